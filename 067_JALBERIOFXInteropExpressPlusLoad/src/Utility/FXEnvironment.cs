using System;
using System.IO;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility
{
    static class FXEnvironment
    {
        public enum eSpecialFolder
        {
            eXpressLocalApplicationData
        }

        /// <summary>
        /// Creates a new empty folder under the given special folder and returns its path.
        /// </summary>
        public static string CreateTempFolder(eSpecialFolder folder)
        {
            string root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FXBuilderExpress");
            string path = Path.Combine(Path.Combine(root, "Temp"), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }
    }
}
