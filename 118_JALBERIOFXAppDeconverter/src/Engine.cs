using System.IO;
using System.Xml;

namespace JALBERIO.FX.AppDeconverter
{
    /// <summary>
    /// Turns an application file of 4.0 or later into the format of the files written before 4.0,
    /// for the tools that read only that one.
    /// </summary>
    public static class Engine
    {
        private const string XML_ELEM_APP_PROFILE = "ApplicationProfile";
        private const string XML_ELEM_NETWORK_PROFILES = "NetworkProfiles";
        private const string XML_ELEM_TOOL = "Tool";

        /// <summary>
        /// The tool the old files name: readers take the files of "FXBuilder 3" as they are.
        /// </summary>
        public const string OLD_TOOL = "FXBuilder 3.0.0.0";

        /// <summary>
        /// The root of the deconverted file: the application points and the network profiles are
        /// replaced by the old Profile, every other section stays. The file is also written, under
        /// its own name, into tmpDir.
        /// </summary>
        public static XmlElement Deconvert(string file, string snvtPath, string tmpDir)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(file);
            XmlElement root = doc.DocumentElement;

            XmlNode profile = doc.ImportNode(DeConverterServer.DeConvert(doc, snvtPath), true);
            root.ReplaceChild(profile, root.SelectSingleNode(XML_ELEM_APP_PROFILE));
            root.RemoveChild(root.SelectSingleNode(XML_ELEM_NETWORK_PROFILES));
            root.SelectSingleNode(XML_ELEM_TOOL).InnerText = OLD_TOOL;

            Directory.CreateDirectory(tmpDir);
            doc.Save(Path.Combine(tmpDir, Path.GetFileName(file)));
            return root;
        }
    }
}
