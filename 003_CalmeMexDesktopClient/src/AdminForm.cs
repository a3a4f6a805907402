using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using ComponentOwl.BetterListView;
using DevExpress.XtraNavBar;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Controls.Util;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client
{
    public partial class AdminForm : NotifiableForm, IObserver<DesktopApplicationTemplate>, IObserver<DesktopWorkgroup>
    {
        private readonly MainForm _mainForm;
        /// <summary>
        /// Keyed by list control, with one subscription token per list.
        /// </summary>
        private readonly Dictionary<object, IDisposable> _cancellations = new Dictionary<object, IDisposable>();
        private DesktopApplicationTemplate _currentTemplate;
        private DesktopWorkgroup _currentWorkgroup;
        private EditorContainer _currentEditorContainer;
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        public AdminForm()
        {
            InitializeComponent();
        }

        public AdminForm(MainForm mainForm) : this()
        {
            _mainForm = mainForm;
            splitContainerAdv1.Dock = DockStyle.Fill;
            applicationTemplateNavigator.ItemLeftClick += applicationTemplateList_ApplicationTemplateLeftClick;
            workgroupListControl.ItemLeftClick += workgroupList_ItemLeftClick;

            // Hide workgroups if not enabled in the current version
            if (!Properties.Settings.Default.EnableWorkgroups)
            {
                navBarControl1.Groups.Remove(navBarGroupWorkgroups);
            }
        }
        /// <summary>
        /// This is read only when an editor is created, so changing it does not affect an editor
        /// that is already open.
        /// </summary>
        public bool EditorsAreReadOnly { get; set; }

        public void SetupUiConnectivity(bool isOnline)
        {
            var isInOfflineMode = _mainForm.BookmarkService.UserDataCache.IsOfflineCache;
            // Editors are read-only while the data comes from the offline cache, even when
            // connected. The toolbar buttons depend only on isOnline.
            EditorsAreReadOnly = isInOfflineMode || !isOnline;
            toolStripButtonAdd.Enabled = isOnline;
            toolStripButtonTasks.Enabled = isOnline;
        }

        /// <summary>
        /// Function checks if a new editor can be opened by attempting to close the current editor (if one is open).
        /// Closure is not allowed if there are pending unsaved changes.  In this case, the current editor will not be closed
        /// and the new editor will not be able to open.
        /// </summary>
        bool CanOpenNewEditor()
        {
            var canOpenNewEditor = true;
            // A container that has lost its parent, such as one force-closed after a save or
            // delete, counts as already closed and is not asked again.
            if (_currentEditorContainer != null && _currentEditorContainer.Parent != null)
            {
                // False means the user kept unsaved changes. The current editor and
                // _currentTemplate stay as they are, and the caller must not open anything.
                canOpenNewEditor = _currentEditorContainer.TryClose();
                if (canOpenNewEditor)
                {
                    // This reads _currentTemplate, so it must run here, before the caller replaces
                    // _currentTemplate with the next item. It drops the template being abandoned
                    // from the navigator if that template was never saved.
                    RemoveUnsavedCurrentTemplateFromNavigator();
                    _currentEditorContainer.Dispose();
                    _currentEditorContainer = null;
                }
            }
            return canOpenNewEditor;
        }

        void applicationTemplateList_ApplicationTemplateLeftClick(object sender, DesktopApplicationTemplate template)
        {
            EditTemplate(template);
        }

        void EditTemplate(DesktopApplicationTemplate template)
        {
            // This check must come before _currentTemplate changes, because closing the old editor
            // decides what to remove by looking at _currentTemplate.
            if (CanOpenNewEditor() == false)
            {
                return;
            }

            // Ensure _currentTemplate is set
            if (_currentTemplate != template)
            {
                _currentTemplate = template;
            }


            _mainForm.SetMarqueeActive(true);
            Application.UseWaitCursor = true;
            // This lets the marquee and wait cursor paint before the editor is built on the UI
            // thread.
            Application.DoEvents();

            var requiresRestart = _mainForm.BookmarkService.AllTemplates.Any(p => p.TemplateTypeId == DesktopApplicationTemplate.RequestNew);
            _currentEditorContainer = new EditorContainer("Application Template")
                                      {
                                          Editor = new ApplicationTemplateEditor(_mainForm, _currentTemplate, requiresRestart),
                                          ShowDeleteButton = !EditorsAreReadOnly,
                                          ShowSaveButton = !EditorsAreReadOnly
                                      };

            splitContainerAdv1.Panel2.Controls.Add(_currentEditorContainer);

            // Pending messages for the newly added editor are processed before the busy indicators
            // are cleared.
            Application.DoEvents();
            _mainForm.SetMarqueeActive(false);
            Application.UseWaitCursor = false;

            _currentEditorContainer.SaveChanges += template_SaveChanges;
            _currentEditorContainer.DeleteItem += template_DeleteItem;
            _currentEditorContainer.CancelItem += template_CancelItem;
        }

        void template_CancelItem(object sender, EventArgs e)
        {
            RemoveUnsavedCurrentTemplateFromNavigator();
        }

        void RemoveUnsavedCurrentTemplateFromNavigator()
        {
            // A negative id marks an unsaved template. If _currentTemplate is null, the lifted
            // comparison is false and nothing is removed.
            if (_currentTemplate?.DataSetInstanceTemplateId < 0)
            {
                applicationTemplateNavigator.RemoveTemplate(_currentTemplate);
            }
        }

        void template_DeleteItem(object sender, EventArgs e)
        {
            var caption = "Confirm Deletion";
            var message = string.Format("Deleting template '{0}' will also delete any logins associated with it.  This " +
                                         "will affect all users.\r\n\r\n" +
                                         "Are you sure you wish to delete this template?", _currentTemplate.ApplicationName);

            // Button2 makes "No" the default, so pressing Enter does not delete.
            var result = MessageBox.Show(this, message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
            if (result == DialogResult.No)
                return;

            // Close the editor and remove it from the parent control.
            ((EditorContainer)sender).TryClose(force: true);

            _mainForm.DeleteApplicationTemplate(_currentTemplate);
        }

        void template_SaveChanges(object sender, EventArgs e)
        {
            if (_currentTemplate == null)
            {
                log.Debug("Current template null in template_saveChanges");
                return;
            }

            try
            {
                var editor = (ApplicationTemplateEditor)((EditorContainer)sender)?.Editor;
                if (editor == null)
                {
                    log.Debug("Editor (i.e. sender parameter) null in template_saveChanges");
                    return;
                }

                // An unmodified save does nothing, and the editor stays open.
                if (editor.IsModified)
                {
                    var origTemplate = editor.OriginalTemplate;
                    var newTemplate = editor.Template;
                    // A desktop application template without a path to the application is flagged as invalid.
                    if (newTemplate.TemplateTypeId == DesktopApplicationTemplate.DesktopApplication && string.IsNullOrEmpty(newTemplate.PathToApp))
                    {
                        var caption = "Invalid Template";
                        const string message = "The template does not have a path set so will be flagged as invalid.";
                        MessageBox.Show(this, message, caption, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        if (!newTemplate.ApplicationName.StartsWith("(Invalid) "))
                        {
                            newTemplate.ApplicationName = "(Invalid) " + newTemplate.ApplicationName;
                        }
                    }

                    // The edits are copied into the original object rather than replacing it, so
                    // every existing reference sees them. IsModified marks it for the save below.
                    origTemplate.CopyFrom(newTemplate);
                    origTemplate.IsModified = true;

                    // Copying, notifying and then saving must happen in this order, so the saved
                    // data includes the edit.
                    _mainForm.NotifyChildrenOnDataChange();
                    _mainForm.SaveBookmarkData();

                    // Make sure other bookmarks which use this template get the latest status.
                    foreach (var bookmark in _mainForm.AllBookmarks.Where(p => p.DataSetInstanceTemplateId == origTemplate.DataSetInstanceTemplateId))
                    {
                        bookmark.ApplicationTemplate = origTemplate;
                    }
                
                    // Close the editor and remove it from the parent control.
                    var editorContainer = (EditorContainer) sender;
                    editorContainer.TryClose(force: true);
                }
            }
            catch(Exception ex)
            {
                // The exception is logged and shown. A failure before the forced close leaves the
                // editor open with its edits.
                log.Error("Unexpected exception in template_saveChanges", ex);
                MessageBox.Show(this, "The template could not be saved.  The error was:\r\n\r\n" + ex.Message, "Error Saving Template", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        void PopulateTemplateNavigatorGroup(ApplicationTemplateList templateList, BetterListViewView view)
        {
            templateList.Templates = _mainForm.AllTemplates;
            templateList.View = view;
            SubscribeToTemplateList(templateList);
        }

        void AddNewTemplate(int? templateTypeId = null)
        {
            // This is checked before the new template is created and added to the navigator, so a
            // refused close leaves the list unchanged.
            if (CanOpenNewEditor() == false)
            {
                return;
            }

            _currentTemplate = new DesktopApplicationTemplate();
            // The new id is one below the lowest existing id and never above -1, so each unsaved
            // template gets its own negative id. Ids {5, 12} give Math.Min(-1, 4) = -1; ids {-3,
            // 7} give -4. A null or empty list gives -1.
            _currentTemplate.DataSetInstanceTemplateId = _mainForm.AllTemplates != null && _mainForm.AllTemplates.Any()
                ? Math.Min(-1, _mainForm.AllTemplates.Min(p => p.DataSetInstanceTemplateId) - 1)
                : -1; // negative ids mark templates that have not been saved yet

            if (templateTypeId != null)
            {
                _currentTemplate.TemplateTypeId = (int) templateTypeId;
            }
            applicationTemplateNavigator.AddTemplate(_currentTemplate);
            EditTemplate(_currentTemplate);
        }

        void workgroupList_ItemLeftClick(object sender, DesktopWorkgroup workgroup)
        {
            EditGroup(workgroup);
        }

        void EditGroup(DesktopWorkgroup group)
        {
            if (CanOpenNewEditor() == false)
            {
                return;
            }

            // Ensure _currentWorkgroup is set
            if (_currentWorkgroup != group)
            {
                _currentWorkgroup = group;
            }

            _currentEditorContainer = new EditorContainer("Workgroup") 
                                     {
                                         Editor = new WorkgroupEditor(_currentWorkgroup, _mainForm.AllTemplates)
                                     };

            splitContainerAdv1.Panel2.Controls.Add(_currentEditorContainer);
            _currentEditorContainer.SaveChanges += template_SaveChanges;
        }

        void toolStripButtonVault_Click(object sender, EventArgs e)
        {
            _mainForm.OpenMyVaultForm();
        }

        public override void BookmarksRefreshed()
        {
            // Only refresh our form if the client app data is all loaded or it will fail
            if (!_mainForm.DataIsLoaded)
                return;

            PopulateTemplateNavigatorGroup(applicationTemplateNavigator, BetterListViewView.SmallIcon);
            // Workgroups are shown sorted by name.
            PopulateWorkgroupNavigatorGroup(workgroupListControl, _mainForm.AllGroups.OrderBy(workgroup => workgroup.Name), BetterListViewView.SmallIcon);
        }

        void PopulateWorkgroupNavigatorGroup(WorkgroupList workgroupList, IEnumerable<DesktopWorkgroup> workgroups, BetterListViewView view)
        {
            workgroupListControl.Workgroups = workgroups;
            workgroupListControl.View = view;
            SubscribeToWorkgroupList(workgroupList);
        }

        public void SubscribeToTemplateList(ApplicationTemplateList templateList)
        {
            // Dictionary.Add throws on a duplicate key, so any earlier subscription for this list
            // is disposed and removed first. This also stops repeated refreshes from stacking
            // subscriptions.
            UnsubscribeToTemplateList(templateList);
            _cancellations.Add(templateList, templateList.Subscribe(this));
        }

        public void UnsubscribeToTemplateList(ApplicationTemplateList templateList)
        {
            if (_cancellations.ContainsKey(templateList))
            {
                _cancellations[templateList].Dispose();
                _cancellations.Remove(templateList);
            }
        }
        /// <summary>
        /// Keeps _currentTemplate in step with the list, so EditTemplate may find it already set;
        /// while an editor is open, its template stays current until the editor closes.
        /// </summary>
        public void OnNext(DesktopApplicationTemplate value)
        {
            if (_currentEditorContainer?.Parent == null)
            {
                _currentTemplate = value;
            }
        }


        public void SubscribeToWorkgroupList(WorkgroupList list)
        {
            // Same as the template list: unsubscribe first, so refreshing never adds a duplicate
            // key.
            UnsubscribeToWorkgroupList(list);
            _cancellations.Add(list, list.Subscribe(this));
        }

        public void UnsubscribeToWorkgroupList(WorkgroupList list)
        {
            if (_cancellations.ContainsKey(list))
            {
                _cancellations[list].Dispose();
                _cancellations.Remove(list);
            }
        }
        /// <summary>
        /// Keeps _currentWorkgroup in step with the workgroup list.
        /// </summary>
        public void OnNext(DesktopWorkgroup value)
        {
            _currentWorkgroup = value;
        }

        void toolStripButtonAdd_Click(object sender, EventArgs e)
        {
            AddNewTemplate();
        }

        void toolStripButtonTasks_Click(object sender, EventArgs e)
        {
            var adminTaskList = new Controls.Workflow.AdminTaskList(this);
            adminTaskList.Show();
        }

        // User has requested a web-login template https://<host>/AddMyLogin?url=http%3A%2F%2Fxyz from the browser
        public void DoWebTemplateFromUserRequest(string url)
        {
            AddNewWebTemplate(DesktopApplicationTemplate.WebLogin);
            MainForm.ScriptService.UrlReceivedFromTrainer(url);
        }

        void AddNewWebTemplate(int templateTypeId)
        {
            AddNewTemplate(templateTypeId);
        }

        /// <summary>
        /// Error and completion notifications from the lists are ignored.
        /// </summary>
        public void OnError(Exception error)
        {
        }

        public void OnCompleted()
        {
        }
    }

}
