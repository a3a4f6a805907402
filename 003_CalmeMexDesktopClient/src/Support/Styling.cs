/*
 * Sets a form's back colour from one of four fixed palettes. It then walks the whole control tree,
 * giving every ToolStrip and StatusStrip a second colour. Only controls present at the time of the
 * call are changed.
 */
using System.Drawing;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client.Styling
{
    public enum FormVisualStyle
    {
        Office2010Blue,
        Office2010Silver,
        Office2010Black,
        Office2013White
    }

    /// <summary>
    /// Colours a form and its tool strips in a visual style.
    /// </summary>
    public static class StyleHelper
    {
        public static void ApplyVisualStyle(Form form, FormVisualStyle style)
        {
            Color back, tools;
            // Office2010Blue uses the default branch, as does any value outside the enum.
            switch (style)
            {
                case FormVisualStyle.Office2010Silver:
                    back = Color.FromArgb(233, 237, 241);
                    tools = Color.FromArgb(221, 226, 231);
                    break;
                case FormVisualStyle.Office2010Black:
                    back = Color.FromArgb(83, 83, 83);
                    tools = Color.FromArgb(145, 145, 145);
                    break;
                case FormVisualStyle.Office2013White:
                    back = Color.White;
                    tools = Color.White;
                    break;
                default:
                    back = Color.FromArgb(207, 221, 238);
                    tools = Color.FromArgb(223, 233, 245);
                    break;
            }
            form.BackColor = back;
            Apply(form, tools);
        }

        private static void Apply(Control parent, Color tools)
        {
            foreach (Control control in parent.Controls)
            {
                if (control is ToolStrip || control is StatusStrip)
                {
                    control.BackColor = tools;
                }
                // Recurses into every control, not only strips, so strips nested in panels are
                // reached too.
                Apply(control, tools);
            }
        }
    }
}
