// Stand-in for the Syncfusion Windows Forms controls (paid licence, not served here): the types of
// namespace Syncfusion.Windows.Forms.Tools that the client and CalmeMex.Windows use, built on the
// nearest WinForms controls. Settings that only change looks are stored and returned.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Syncfusion.Windows.Forms.Tools
{
    public enum BackButtonAlignment { Left, Right, Top }

    public enum LauncherStyle { Office2007, Metro }

    public enum RibbonHeaderImage { None }

    public enum RibbonStyle { Office2007, Office2010, Office2013 }

    public enum Appearance { Default, Advanced }

    public enum HorzFlowAlign { Left, Center, Right }

    public enum StatusBarAdvPanelType { Default, CapsLockInfo }

    public enum CaptionAlignment { Top, Bottom }

    /// <summary>
    /// A form whose ribbon shows, as one tab each, the <see cref="RibbonPanelMergeContainer" /> of
    /// every MDI child, captioned by the container's Text.
    /// </summary>
    public class RibbonForm : Form
    {
        private MdiClient _mdiClient;

        public Padding Borders { get; set; }
        public Image HelpButtonImage { get; set; }

        private RibbonControlAdv Ribbon => Controls.OfType<RibbonControlAdv>().FirstOrDefault();

        protected override void OnLoad(EventArgs e)
        {
            _mdiClient = Controls.OfType<MdiClient>().FirstOrDefault();
            if (_mdiClient != null)
            {
                _mdiClient.ControlAdded += MdiClientControlAdded;
            }
            base.OnLoad(e);
        }

        private void MdiClientControlAdded(object sender, ControlEventArgs e)
        {
            var child = e.Control as Form;
            var ribbon = Ribbon;
            if (child == null || ribbon == null)
            {
                return;
            }
            foreach (var container in Descendants(child).OfType<RibbonPanelMergeContainer>().ToList())
            {
                ribbon.MergePanel(child, container);
            }
            child.FormClosed += (s, args) => ribbon.UnmergePanels(child);
        }

        protected override void OnMdiChildActivate(EventArgs e)
        {
            base.OnMdiChildActivate(e);
            if (ActiveMdiChild != null)
            {
                Ribbon?.SelectPanelOf(ActiveMdiChild);
            }
        }

        private static IEnumerable<Control> Descendants(Control control)
        {
            foreach (Control child in control.Controls)
            {
                yield return child;
                foreach (var descendant in Descendants(child))
                {
                    yield return descendant;
                }
            }
        }
    }

    /// <summary>
    /// The ribbon: a row of tabs over a body that shows the selected tab's panel.
    /// </summary>
    public class RibbonControlAdv : Control, ISupportInitialize
    {
        private const int TabHeight = 28;
        private const int BodyHeight = 110;
        private readonly FlowLayoutPanel _tabs = new FlowLayoutPanel { Dock = DockStyle.Top, Height = TabHeight, WrapContents = false };
        private readonly Panel _body = new Panel { Dock = DockStyle.Fill };
        private readonly List<Tuple<Form, RibbonPanelMergeContainer, RadioButton>> _merged = new List<Tuple<Form, RibbonPanelMergeContainer, RadioButton>>();
        private bool _minimizePanel;

        public RibbonControlAdv()
        {
            Dock = DockStyle.Top;
            Height = TabHeight + BodyHeight;
            Controls.Add(_body);
            Controls.Add(_tabs);
            Header = new RibbonHeader();
            OfficeMenu = new ToolStripDropDown();
            SystemText = new RibbonSystemText();
        }

        /// <summary>
        /// Collapses the ribbon to its row of tabs.
        /// </summary>
        public bool MinimizePanel
        {
            get => _minimizePanel;
            set
            {
                _minimizePanel = value;
                _body.Visible = !value;
                Height = value ? TabHeight : TabHeight + BodyHeight;
            }
        }

        /// <summary>
        /// Stored only: the ribbon's height follows MinimizePanel.
        /// </summary>
        public new Size MinimumSize { get; set; }

        public RibbonHeader Header { get; }
        public ToolStripDropDown OfficeMenu { get; }
        public RibbonSystemText SystemText { get; }
        public List<ToolStripTabGroup> TabGroups { get; } = new List<ToolStripTabGroup>();
        /// <summary>
        /// Stored only: setting it switches no tab here, unlike Syncfusion, where it selects that
        /// ribbon tab; the tabs shown are those of the merged panels.
        /// </summary>
        public ToolStripTabItem SelectedTab { get; set; }
        public BackButtonAlignment BackStageButtonAlignment { get; set; }
        public Font CaptionFont { get; set; }
        public LauncherStyle LauncherStyle { get; set; }
        public Font MenuButtonFont { get; set; }
        public string MenuButtonText { get; set; }
        public bool MenuButtonVisible { get; set; }
        public int MenuButtonWidth { get; set; }
        public Color MenuColor { get; set; }
        public Office2013ColorTable Office2013ColorTable { get; set; }
        public ToolStripEx.ColorScheme OfficeColorScheme { get; set; }
        public PictureBoxSizeMode QuickPanelImageLayout { get; set; }
        public RibbonHeaderImage RibbonHeaderImage { get; set; }
        public RibbonStyle RibbonStyle { get; set; }
        public bool ShowCaption { get; set; }
        public bool ShowQuickItemsDropDownButton { get; set; }
        public bool ShowRibbonDisplayOptionButton { get; set; }
        public SuperAccelerator SuperAccelerator { get; set; }

        internal void MergePanel(Form child, RibbonPanelMergeContainer container)
        {
            var tab = new RadioButton { Appearance = System.Windows.Forms.Appearance.Button, AutoSize = true, Text = container.Text, Margin = new Padding(2, 2, 0, 0) };
            _merged.Add(Tuple.Create(child, container, tab));
            container.Parent = _body;
            container.Dock = DockStyle.Fill;
            foreach (Control control in container.Controls)
            {
                control.Dock = DockStyle.Fill;
            }
            tab.CheckedChanged += (sender, e) =>
            {
                container.Visible = tab.Checked;
                if (tab.Checked && child.MdiParent != null && child.MdiParent.ActiveMdiChild != child)
                {
                    child.BringToFront();
                    child.Activate();
                }
            };
            _tabs.Controls.Add(tab);
            tab.Checked = true;
        }

        internal void UnmergePanels(Form child)
        {
            foreach (var merged in _merged.Where(m => m.Item1 == child).ToList())
            {
                _merged.Remove(merged);
                _tabs.Controls.Remove(merged.Item3);
                _body.Controls.Remove(merged.Item2);
                merged.Item3.Dispose();
                merged.Item2.Dispose();
            }
            var last = _merged.LastOrDefault();
            if (last != null)
            {
                last.Item3.Checked = true;
            }
        }

        internal void SelectPanelOf(Form child)
        {
            var merged = _merged.FirstOrDefault(m => m.Item1 == child);
            if (merged != null)
            {
                merged.Item3.Checked = true;
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    public class RibbonHeader
    {
        public List<ToolStripTabItem> MainItems { get; } = new List<ToolStripTabItem>();

        /// <summary>
        /// Only records the item, so no tab appears for it here, unlike Syncfusion, where a main
        /// item becomes a tab of the ribbon.
        /// </summary>
        public void AddMainItem(ToolStripTabItem item)
        {
            MainItems.Add(item);
        }
    }

    public class RibbonSystemText
    {
        public string QuickAccessDialogDropDownName { get; set; }
        public string RenameDisplayLabelText { get; set; }
    }

    /// <summary>
    /// A tab of the ribbon defined in the designer; the client hides its only one.
    /// </summary>
    public class ToolStripTabItem : Component
    {
        public RibbonPanel Panel { get; } = new RibbonPanel();
        public string Name { get; set; }
        public int Position { get; set; }
        public Size Size { get; set; }
        public object Tag { get; set; }
        public string Text { get; set; }
        /// <summary>
        /// Stored only: the item is never drawn here, so Visible hides nothing, whereas in
        /// Syncfusion setting it to false hides the tab.
        /// </summary>
        public bool Visible { get; set; }
    }

    public class RibbonPanel : Panel
    {
        public int ScrollPosition { get; set; }
    }

    public class ToolStripTabGroup
    {
        public Color Color { get; set; }
        public Font Font { get; set; }
        public string Name { get; set; }
        public bool Visible { get; set; }
    }

    public class Office2013ColorTable
    {
        public Color BackStageCaptionColor { get; set; }
        public Color ButtonBackgroundPressed { get; set; }
        public Color ButtonBackgroundSelected { get; set; }
        public Color CaptionBackColor { get; set; }
        public Color CaptionForeColor { get; set; }
        public Color CheckedTabColor { get; set; }
        public Color CheckedTabForeColor { get; set; }
        public Color CloseButtonColor { get; set; }
        public Color ContextMenuBackColor { get; set; }
        public Color ContextMenuItemSelected { get; set; }
        public Color HeaderColor { get; set; }
        public Color HoverTabForeColor { get; set; }
        public Color LauncherBackColorSelected { get; set; }
        public Color LauncherColorNormal { get; set; }
        public Color LauncherColorSelected { get; set; }
        public Color MaximizeButtonColor { get; set; }
        public Color MinimizeButtonColor { get; set; }
        public Color PanelBackColor { get; set; }
        public Color RestoreButtonColor { get; set; }
        public Color RibbonPanelBorderColor { get; set; }
        public Color SelectedTabBorderColor { get; set; }
        public Color SelectedTabColor { get; set; }
        public Color SplitButtonBackgroundPressed { get; set; }
        public Color SplitButtonBackgroundSelected { get; set; }
        public Color SystemButtonBackground { get; set; }
        public Color TabBackColor { get; set; }
        public Color TabForeColor { get; set; }
        public Color TitleColor { get; set; }
        public Color ToolStripBackColor { get; set; }
        public Color ToolStripBorderColor { get; set; }
        public Color ToolStripItemForeColor { get; set; }
        public Color ToolStripSpliterColor { get; set; }
        public Color UpDownButtonBackColor { get; set; }
    }

    /// <summary>
    /// Key tips over the ribbon; not shown by the stand-in.
    /// </summary>
    public class SuperAccelerator : Component
    {
        public SuperAccelerator(Form form)
        {
        }

        public Appearance Appearance { get; set; }
    }

    /// <summary>
    /// A status bar that lays its panels out in a row.
    /// </summary>
    public class StatusBarAdv : Panel, ISupportInitialize
    {
        public StatusBarAdv()
        {
            Dock = DockStyle.Bottom;
            Height = 25;
        }

        public Size BeforeTouchSize { get; set; }
        public Rectangle CustomLayoutBounds { get; set; }
        public Size Spacing { get; set; }
        public bool ThemesEnabled { get; set; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            var x = Padding.Left;
            // A fixed panel height, so that an AutoSize bar does not grow with its own panels.
            const int height = 21;
            foreach (Control panel in Controls.Cast<Control>().Where(c => c.Visible).OrderBy(c => c.Location.X))
            {
                var statusPanel = panel as StatusBarAdvPanel;
                var width = statusPanel != null && statusPanel.SizeToContent
                    ? TextRenderer.MeasureText(panel.Text ?? string.Empty, panel.Font).Width + 16
                    : panel.Width;
                panel.SetBounds(x, 2, width, height);
                x += width + Spacing.Width;
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// A panel of the status bar showing its Text; a CapsLockInfo panel shows the Caps Lock state.
    /// </summary>
    public class StatusBarAdvPanel : Label, ISupportInitialize
    {
        private readonly ToolTip _toolTip = new ToolTip();
        private Timer _capsLockTimer;
        private StatusBarAdvPanelType _panelType;
        private HorzFlowAlign _hAlign;

        public StatusBarAdvPanel()
        {
            AutoSize = false;
            TextAlign = ContentAlignment.MiddleLeft;
        }

        public Size BeforeTouchSize { get; set; }
        public new AutoSizeMode AutoSizeMode { get; set; }
        public new Size PreferredSize { get; set; }
        public bool SizeToContent { get; set; }
        public bool ThemesEnabled { get; set; }

        public HorzFlowAlign HAlign
        {
            get => _hAlign;
            set
            {
                _hAlign = value;
                TextAlign = value == HorzFlowAlign.Center ? ContentAlignment.MiddleCenter : value == HorzFlowAlign.Right ? ContentAlignment.MiddleRight : ContentAlignment.MiddleLeft;
            }
        }

        public string ToolTip
        {
            get => _toolTip.GetToolTip(this);
            set => _toolTip.SetToolTip(this, value);
        }

        public StatusBarAdvPanelType PanelType
        {
            get => _panelType;
            set
            {
                _panelType = value;
                if (value == StatusBarAdvPanelType.CapsLockInfo && _capsLockTimer == null)
                {
                    _capsLockTimer = new Timer { Interval = 250 };
                    _capsLockTimer.Tick += (sender, e) => ShowCapsLock();
                    _capsLockTimer.Start();
                    ShowCapsLock();
                }
            }
        }

        private void ShowCapsLock()
        {
            bool capsLock;
            try
            {
                capsLock = IsKeyLocked(Keys.CapsLock);
            }
            catch (NotSupportedException)
            {
                capsLock = false;
            }
            Text = capsLock ? "CAPS LOCK ON" : "Caps Lock off";
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _capsLockTimer?.Dispose();
                _toolTip.Dispose();
            }
            base.Dispose(disposing);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// Holds an MDI child's ribbon controls; the parent <see cref="RibbonForm" /> shows it as a tab.
    /// </summary>
    public class RibbonPanelMergeContainer : Panel
    {
        public CaptionAlignment CaptionAlignment { get; set; }
        public int ScrollPosition { get; set; }
        public bool ShowCaption { get; set; }
        public bool ShowLauncher { get; set; }
    }

    /// <summary>
    /// A tool strip of the ribbon.
    /// </summary>
    public class ToolStripEx : ToolStrip
    {
        public enum ColorScheme { Managed, Blue, Silver, Black }

        public Image Image { get; set; }
        public bool ShowCaption { get; set; }
        public bool ShowLauncher { get; set; }
    }

    /// <summary>
    /// Two panels with a splitter.
    /// </summary>
    public class SplitContainerAdv : SplitContainer
    {
        public int BeforeTouchSize { get; set; }
        public bool ThemesEnabled { get; set; }

        public new Enums.FixedPanel FixedPanel
        {
            get => (Enums.FixedPanel)base.FixedPanel;
            set => base.FixedPanel = (System.Windows.Forms.FixedPanel)value;
        }
    }

    /// <summary>
    /// An item of a group bar that shows a client control.
    /// </summary>
    public class GroupBarItem : Component
    {
        public Control Client { get; set; }
    }

    public class ButtonAdv : Button
    {
        public Size BeforeTouchSize { get; set; }
        public ButtonAdvBorderStyle BorderStyleAdv { get; set; }
        public Color ComboEditBackColor { get; set; }
        public bool IsBackStageButton { get; set; }
        public Color MetroColor { get; set; }
    }

    public class ButtonEditChildButton : ButtonAdv
    {
        public ButtonEditChildButton()
        {
            FlatStyle = FlatStyle.Flat;
            FlatAppearance.BorderSize = 0;
        }

        public int PreferredWidth { get; set; } = 24;
    }

    /// <summary>
    /// A text box with buttons beside it.
    /// </summary>
    public class ButtonEdit : ContainerControl, ISupportInitialize
    {
        public ButtonEdit()
        {
            TextBox = new TextBox { Dock = DockStyle.Fill, BorderStyle = System.Windows.Forms.BorderStyle.None };
            TextBox.TextChanged += (sender, e) => OnTextChanged(e);
            Buttons = new ButtonEditChildButtonCollection(this);
            Controls.Add(TextBox);
            Height = 24;
            BackColor = SystemColors.Window;
        }

        public TextBox TextBox { get; }

        public ButtonEditChildButtonCollection Buttons { get; }

        public override string Text
        {
            get => TextBox.Text;
            set => TextBox.Text = value;
        }

        public class ButtonEditChildButtonCollection : List<ButtonEditChildButton>
        {
            private readonly ButtonEdit _owner;

            internal ButtonEditChildButtonCollection(ButtonEdit owner)
            {
                _owner = owner;
            }

            public new void Add(ButtonEditChildButton button)
            {
                base.Add(button);
                button.Dock = DockStyle.Right;
                button.Width = button.PreferredWidth;
                _owner.Controls.Add(button);
                button.SendToBack();
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }
}

namespace Syncfusion.Windows.Forms.Tools.Enums
{
    public enum FixedPanel { None, Panel1, Panel2 }
}
