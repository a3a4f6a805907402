using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Properties;

namespace CalmeMex.Desktop.Client
{
    public class AboutBox : Form
    {
        private IContainer components;
        private Label labelProduct;
        private Label labelVersion;
        private Label labelCopyright;
        private Label labelDescription;
        private Button buttonOk;

        public AboutBox()
        {
            InitializeComponent();
            var assembly = Assembly.GetExecutingAssembly();
            Text = "About " + Settings.Default.WhiteLabelName;
            labelProduct.Text = Settings.Default.WhiteLabelName + " Desktop Client";
            labelVersion.Text = "Version " + assembly.GetName().Version;
            // A missing attribute gives null here, which leaves the label empty.
            labelCopyright.Text = assembly.GetCustomAttribute<AssemblyCopyrightAttribute>()?.Copyright;
            labelDescription.Text = assembly.GetCustomAttribute<AssemblyDescriptionAttribute>()?.Description;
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
            labelProduct = new Label();
            labelVersion = new Label();
            labelCopyright = new Label();
            labelDescription = new Label();
            buttonOk = new Button();
            SuspendLayout();

            labelProduct.Font = new Font(Font.FontFamily, 12F, FontStyle.Bold);
            labelProduct.Location = new Point(16, 16);
            labelProduct.Name = "labelProduct";
            labelProduct.Size = new Size(368, 24);

            labelVersion.Location = new Point(16, 48);
            labelVersion.Name = "labelVersion";
            labelVersion.Size = new Size(368, 20);

            labelCopyright.Location = new Point(16, 72);
            labelCopyright.Name = "labelCopyright";
            labelCopyright.Size = new Size(368, 20);

            labelDescription.Location = new Point(16, 100);
            labelDescription.Name = "labelDescription";
            labelDescription.Size = new Size(368, 48);

            buttonOk.DialogResult = DialogResult.OK;
            buttonOk.Location = new Point(296, 156);
            buttonOk.Name = "buttonOk";
            buttonOk.Size = new Size(88, 28);
            buttonOk.Text = "OK";

            AcceptButton = buttonOk;
            CancelButton = buttonOk;
            ClientSize = new Size(400, 196);
            Controls.AddRange(new Control[] { labelProduct, labelVersion, labelCopyright, labelDescription, buttonOk });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "AboutBox";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ResumeLayout(false);
        }
    }
}
