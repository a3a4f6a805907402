/*
 * Picks an icon for a login or template. A desktop program found on this computer gives its
 * associated icon, scaled to 32 or 16 pixels. Anything else, or a failed extraction, gives a
 * shared blank placeholder.
 */
using System;
using System.Drawing;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Support
{
    /// <summary>
    /// The icons of logins and templates: a desktop program's own icon, else a placeholder.
    /// </summary>
    public static class ImageHelpers
    {
        /// <summary>
        /// These instances are returned to every caller, so no caller may dispose them.
        /// </summary>
        private static readonly Image _largePlaceholder = new Bitmap(32, 32);
        private static readonly Image _smallPlaceholder = new Bitmap(16, 16);

        public static Image IconImageFromBookmark(DesktopBookmark bookmark)
        {
            // A login without a template always gets the large placeholder.
            return bookmark.ApplicationTemplate == null ? _largePlaceholder : IconImageFromTemplate(bookmark.ApplicationTemplate, true);
        }

        public static Image IconImageFromTemplate(DesktopApplicationTemplate template, bool large)
        {
            if (template.TemplateTypeId == DesktopApplicationTemplate.DesktopApplication && template.ApplicationExistsOnPC)
            {
                try
                {
                    // Environment variables in the stored path, such as %ProgramFiles%, are
                    // expanded before the lookup.
                    using (var icon = Icon.ExtractAssociatedIcon(Environment.ExpandEnvironmentVariables(template.PathToApp)))
                    {
                        if (icon != null)
                        {
                            // A new bitmap is made on each call, unlike the shared placeholders.
                            return new Bitmap(icon.ToBitmap(), large ? 32 : 16, large ? 32 : 16);
                        }
                    }
                }
                catch (Exception)
                {
                    // Not every program carries an icon.
                }
            }
            return large ? _largePlaceholder : _smallPlaceholder;
        }
    }
}
