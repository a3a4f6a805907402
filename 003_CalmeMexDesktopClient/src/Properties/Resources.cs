/*
 * Supplies the client's named images as empty bitmaps, each made once when the class is first used
 * and shared by all callers. A caller that disposes one spoils it for every other user of that
 * property.
 */
using System.Drawing;

namespace CalmeMex.Desktop.Client.Properties
{
    /// <summary>
    /// The client's images: blank placeholders of the artwork's sizes.
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// 34 by 32 pixels, unlike the other large images at 32 by 32; the _16 entries are 16 by
        /// 16.
        /// </summary>
        internal static Bitmap add34_32 { get; } = new Bitmap(34, 32);
        internal static Bitmap displayLarge { get; } = new Bitmap(32, 32);
        internal static Bitmap displayMedium { get; } = new Bitmap(32, 32);
        internal static Bitmap displaySmall { get; } = new Bitmap(32, 32);
        internal static Bitmap displayIcons { get; } = new Bitmap(32, 32);
        internal static Bitmap displayLarge_16 { get; } = new Bitmap(16, 16);
        internal static Bitmap displayMedium_16 { get; } = new Bitmap(16, 16);
        internal static Bitmap displaySmall_16 { get; } = new Bitmap(16, 16);
        internal static Bitmap displayIcons_16 { get; } = new Bitmap(16, 16);
        internal static Bitmap lock_account { get; } = new Bitmap(32, 32);
        internal static Bitmap people5_32 { get; } = new Bitmap(32, 32);
    }
}
