// Stand-in for the Syncfusion Windows Forms controls (paid licence, not served here): the types of
// namespace Syncfusion.Windows.Forms that the client and CalmeMex.Windows use, on plain WinForms.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Syncfusion.Windows.Forms.Tools;

namespace Syncfusion.Windows.Forms
{
    public enum ButtonAdvBorderStyle { Default, FlatBorder0 }

    /// <summary>
    /// An Office back-stage page; here an empty control with its designer settings.
    /// </summary>
    public class BackStage : Control, ISupportInitialize
    {
        public Size BeforeTouchSize { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public Size ChildItemSize { get; set; }
        public Color CloseButtonForeColor { get; set; }
        public Color CloseButtonHoverForeColor { get; set; }
        public Color CloseButtonPressedForeColor { get; set; }
        public Size ItemSize { get; set; }
        public ToolStripEx.ColorScheme OfficeColorScheme { get; set; }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// Shows banner text in empty text boxes; the client sets no banner, so it only joins its
    /// container.
    /// </summary>
    public class BannerTextProvider : Component
    {
        public BannerTextProvider(IContainer container)
        {
            container?.Add(this);
        }
    }
}
