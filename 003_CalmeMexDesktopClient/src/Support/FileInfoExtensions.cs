using System;
using System.IO;

namespace CalmeMex.Desktop.Client.Support
{
    public static class FileInfoExtensions
    {
        /// <summary>
        /// The path of one file relative to the folder of another, lower case.
        /// </summary>
        public static string GetRelativePathTo(this FileInfo from, FileInfo to)
        {
            var fromUri = new Uri(from.DirectoryName.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar);
            var relative = Uri.UnescapeDataString(fromUri.MakeRelativeUri(new Uri(to.FullName)).ToString());
            return relative.Replace('/', Path.DirectorySeparatorChar).ToLowerInvariant();
        }
    }
}
