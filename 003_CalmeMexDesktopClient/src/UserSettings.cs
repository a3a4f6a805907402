using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Model.Common.Enumerations;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// The settings a user may change: how the client starts, what Lock does, skipping the Active
    /// Directory logon and the vault's tile size.
    /// </summary>
    public class UserSettings : Form
    {
        private IContainer components;
        private Label labelStartup;
        private ComboBox comboBoxStartup;
        private Label labelLock;
        private ComboBox comboBoxLock;
        private CheckBox checkBoxSkipAd;
        private Label labelView;
        private ComboBox comboBoxView;
        private Button buttonOk;
        private Button buttonCancel;

        public UserSettings()
        {
            InitializeComponent();
            comboBoxStartup.DataSource = Enum.GetValues(typeof(AppStartup));
            comboBoxLock.DataSource = Enum.GetValues(typeof(LockBehaviour));
            comboBoxView.DataSource = Enum.GetValues(typeof(ViewSize));
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            comboBoxStartup.SelectedItem = Settings.Default.StartupType;
            comboBoxLock.SelectedItem = Settings.Default.LockButtonBehaviour;
            checkBoxSkipAd.Checked = Settings.Default.SkipADLogin;
            comboBoxView.SelectedItem = Enum.TryParse<ViewSize>(Settings.Default.DefaultViewSetting, true, out var view) ? view : ViewSize.Medium;
        }

        private void buttonOk_Click(object sender, EventArgs e)
        {
            Settings.Default.StartupType = (AppStartup)comboBoxStartup.SelectedItem;
            Settings.Default.LockButtonBehaviour = (LockBehaviour)comboBoxLock.SelectedItem;
            Settings.Default.SkipADLogin = checkBoxSkipAd.Checked;
            Settings.Default.DefaultViewSetting = comboBoxView.SelectedItem.ToString();
            Settings.Default.Save();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            labelStartup = new Label();
            comboBoxStartup = new ComboBox();
            labelLock = new Label();
            comboBoxLock = new ComboBox();
            checkBoxSkipAd = new CheckBox();
            labelView = new Label();
            comboBoxView = new ComboBox();
            buttonOk = new Button();
            buttonCancel = new Button();
            SuspendLayout();

            labelStartup.Location = new Point(16, 19);
            labelStartup.Size = new Size(130, 20);
            labelStartup.Text = "When starting";
            comboBoxStartup.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxStartup.Location = new Point(150, 16);
            comboBoxStartup.Name = "comboBoxStartup";
            comboBoxStartup.Size = new Size(220, 23);

            labelLock.Location = new Point(16, 55);
            labelLock.Size = new Size(130, 20);
            labelLock.Text = "Lock button";
            comboBoxLock.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxLock.Location = new Point(150, 52);
            comboBoxLock.Name = "comboBoxLock";
            comboBoxLock.Size = new Size(220, 23);

            checkBoxSkipAd.Location = new Point(150, 86);
            checkBoxSkipAd.Name = "checkBoxSkipAd";
            checkBoxSkipAd.Size = new Size(220, 24);
            checkBoxSkipAd.Text = "Skip the Active Directory logon";

            labelView.Location = new Point(16, 123);
            labelView.Size = new Size(130, 20);
            labelView.Text = "Vault view";
            comboBoxView.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxView.Location = new Point(150, 120);
            comboBoxView.Name = "comboBoxView";
            comboBoxView.Size = new Size(220, 23);

            buttonOk.DialogResult = DialogResult.OK;
            buttonOk.Location = new Point(188, 164);
            buttonOk.Name = "buttonOk";
            buttonOk.Size = new Size(88, 28);
            buttonOk.Text = "OK";
            buttonOk.Click += buttonOk_Click;

            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonCancel.Location = new Point(282, 164);
            buttonCancel.Name = "buttonCancel";
            buttonCancel.Size = new Size(88, 28);
            buttonCancel.Text = "Cancel";

            AcceptButton = buttonOk;
            CancelButton = buttonCancel;
            ClientSize = new Size(388, 206);
            Controls.AddRange(new Control[] { labelStartup, comboBoxStartup, labelLock, comboBoxLock, checkBoxSkipAd, labelView, comboBoxView, buttonOk, buttonCancel });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "UserSettings";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Settings";
            ResumeLayout(false);
        }
    }
}
