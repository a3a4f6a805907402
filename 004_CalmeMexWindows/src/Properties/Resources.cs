using System.Drawing;

namespace CalmeMex.Windows.Properties
{
    /// <summary>
    /// The images of CalmeMex.Windows' controls: blank placeholders of the artwork's sizes.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap eyeOpen_16 { get; } = new Bitmap(16, 16);

        internal static Bitmap eyeClosed_16 { get; } = new Bitmap(16, 16);

        internal static Bitmap keyboard27 { get; } = new Bitmap(27, 27);

        internal static Bitmap PenBox_21x18 { get; } = new Bitmap(21, 18);
    }
}
