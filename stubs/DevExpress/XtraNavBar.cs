// Stand-in for the DevExpress WinForms navigation bar (not served here): one pane per group, the
// active group's control container shown under its caption.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraNavBar.ViewInfo
{
    public class BaseViewInfoRegistrator
    {
    }

    public class StandardSkinNavigationPaneViewInfoRegistrator : BaseViewInfoRegistrator
    {
        public StandardSkinNavigationPaneViewInfoRegistrator(string skinName)
        {
            SkinName = skinName;
        }

        public string SkinName { get; }
    }
}

namespace DevExpress.XtraNavBar
{
    public enum NavBarGroupStyle { Default, ControlContainer }

    public class NavBarGroupControlContainer : Panel
    {
    }

    public class NavBarGroup : Component
    {
        internal Button Header { get; } = new Button { FlatStyle = FlatStyle.Flat, TextAlign = System.Drawing.ContentAlignment.MiddleLeft };

        public string Caption
        {
            get => Header.Text;
            set => Header.Text = value;
        }

        public NavBarGroupControlContainer ControlContainer { get; set; }
        public bool Expanded { get; set; }
        public int GroupClientHeight { get; set; }
        public NavBarGroupStyle GroupStyle { get; set; }
        public string Name { get; set; }
    }

    public class NavPaneOptions
    {
        public int ExpandedWidth { get; set; }
        public bool ShowExpandButton { get; set; }
        public bool ShowOverflowButton { get; set; }
        public bool ShowOverflowPanel { get; set; }
    }

    public class NavBarGroupCollection : Collection<NavBarGroup>
    {
        private readonly NavBarControl _owner;

        internal NavBarGroupCollection(NavBarControl owner)
        {
            _owner = owner;
        }

        public void AddRange(NavBarGroup[] groups)
        {
            foreach (var group in groups)
            {
                Add(group);
            }
        }

        protected override void InsertItem(int index, NavBarGroup group)
        {
            base.InsertItem(index, group);
            group.Header.Click += _owner.HeaderClick;
            _owner.Controls.Add(group.Header);
            _owner.PerformLayout();
        }

        protected override void RemoveItem(int index)
        {
            var group = this[index];
            base.RemoveItem(index);
            group.Header.Click -= _owner.HeaderClick;
            _owner.Controls.Remove(group.Header);
            if (group.ControlContainer != null)
            {
                group.ControlContainer.Visible = false;
            }
            if (_owner.ActiveGroup == group)
            {
                _owner.ActiveGroup = this.FirstOrDefault();
            }
            _owner.PerformLayout();
        }
    }

    public class NavBarControl : Control, ISupportInitialize
    {
        private NavBarGroup _activeGroup;

        public NavBarControl()
        {
            Groups = new NavBarGroupCollection(this);
        }

        public NavBarGroupCollection Groups { get; }
        public NavPaneOptions OptionsNavPane { get; } = new NavPaneOptions();
        public int NavigationPaneMaxVisibleGroups { get; set; }
        public ViewInfo.BaseViewInfoRegistrator View { get; set; }

        public NavBarGroup ActiveGroup
        {
            get => _activeGroup;
            set
            {
                _activeGroup = value;
                foreach (var group in Groups)
                {
                    group.Expanded = group == value;
                }
                PerformLayout();
            }
        }

        internal void HeaderClick(object sender, System.EventArgs e)
        {
            ActiveGroup = Groups.First(g => g.Header == sender);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            const int headerHeight = 26;
            var y = 0;
            var bodyHeight = System.Math.Max(0, ClientSize.Height - Groups.Count * headerHeight);
            foreach (var group in Groups)
            {
                group.Header.SetBounds(0, y, ClientSize.Width, headerHeight);
                y += headerHeight;
                if (group.ControlContainer == null)
                {
                    continue;
                }
                group.ControlContainer.Visible = group == _activeGroup;
                if (group == _activeGroup)
                {
                    group.ControlContainer.SetBounds(0, y, ClientSize.Width, bodyHeight);
                    y += bodyHeight;
                }
            }
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
            PerformLayout();
        }
    }
}
