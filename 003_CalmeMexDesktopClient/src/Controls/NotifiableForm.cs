/*
 * Borderless base form whose BookmarksRefreshed method does nothing here and is virtual, so
 * derived forms can react when bookmarks are refreshed.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls
{
    public class NotifiableForm : Form
    {
        private IContainer components;

        public NotifiableForm()
        {
            InitializeComponent();
        }

        public virtual void BookmarksRefreshed()
        {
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
            SuspendLayout();
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(284, 262);
            FormBorderStyle = FormBorderStyle.None;
            Name = "NotifiableForm";
            Text = "NotifiableForm";
            ResumeLayout(false);
        }
    }
}
