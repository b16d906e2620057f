/*
 * Keeps a single shared catalogue of templates read from a source folder. Each subfolder named
 * "cat_<name>" becomes a category. Each subfolder of a category that holds .apx files becomes a
 * TemplateInfo. That TemplateInfo is built from the first .apx file, from sibling icon, document
 * and image files with the same base name, and from .skc files found under Skins. CreateInstance
 * rescans only when the path differs from the last one loaded, and GetInstance reuses that path.
 * The static m_sourcePath is shared between these factories and LoadCategories, while each load
 * replaces m_Categories wholesale.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.XPath;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public class TemplatesRepository
    {
        private static TemplatesRepository m_Instance;
        private List<TemplateCategory> m_Categories;
        private static string m_sourcePath;

        private TemplatesRepository()
        {
        }

        public static TemplatesRepository CreateInstance(string sourcePath)
        {
            if (m_Instance == null) m_Instance = new TemplatesRepository();
            // Uses an ordinal string comparison, so "C:\T" and "C:\T\" count as different and
            // trigger a rescan. A first call with null matches the initial null path, so nothing
            // loads and Categories stays null.
            if (sourcePath != m_sourcePath) m_Instance.LoadCategories(sourcePath);
            return m_Instance;
        }

        public static TemplatesRepository GetInstance() {
            // Called before any CreateInstance, this creates the instance with no categories
            // loaded, because the stored path is still null.
            return CreateInstance(m_sourcePath);
        }

        public string SourcePath {
            get { return m_sourcePath; }
        }

        public List<TemplateCategory> Categories 
        {
            get { return m_Categories; }
        }

        public void LoadCategories(string sourcePath)
        {
            // The path is recorded before the existence check. A missing folder therefore leaves
            // an empty list, and a later CreateInstance with the same path will not rescan it.
            m_sourcePath = sourcePath;
            m_Categories = new List<TemplateCategory>();

            if (Directory.Exists(sourcePath))
            {
                string[] aDirectories = Directory.GetDirectories(sourcePath);
                foreach (string directory in aDirectories)
                {
                    string sDirName = Path.GetFileName(directory);
                    // The prefix match is case-sensitive. For example, "cat_Motion" gives "Motion"
                    // as both the first and the second argument, because Substring(4) removes the
                    // prefix.
                    if (sDirName.StartsWith("cat_"))
                    {
                        TemplateCategory oTC = new TemplateCategory(sDirName.Substring(4), sDirName.Substring(4), directory);
                        m_Categories.Add(oTC);
                        // The category is added before its templates are read, so a category with
                        // no loadable templates still appears in the list.
                        pLoadTemplates(directory, oTC.Templates);
                    }
                }
            }
        }

        /// <summary>
        /// Runs a linear search and returns the first exact GUID match across categories. Templates
        /// without a TemplateInfo node have GUID "", so GetTemplate("") returns the first of those.
        /// It returns null when nothing matches.
        /// </summary>
        public TemplateInfo GetTemplate(string guuid) {
            foreach (TemplateCategory cat in m_Categories) {
                foreach (TemplateInfo t in cat.Templates) {
                    if (t.GUID == guuid) return t;
                }
            }
            return null;
        }

        /// <summary>
        /// Build a TemplateInfo structure from an template folder
        /// </summary>
        public TemplateInfo GetTemplateInfo(string path, string apx)
        {
            // Sibling files must share the .apx base name. For "Press.apx" it looks for Press.ico,
            // then Press.pdf or else Press.doc, then Press.bmp, .gif or .png in that order. Each
            // lookup yields "" when no file is found.
            string sTemplateName = Path.GetFileNameWithoutExtension(apx);
            string sIco = pGetFile(path, sTemplateName, ".ico");
            string sDoc = pGetFile(path, sTemplateName, ".pdf");
            if (String.IsNullOrEmpty(sDoc)) sDoc = pGetFile(path, sTemplateName, ".doc");
            string sImage = pGetFile(path, sTemplateName, ".bmp");
            if (String.IsNullOrEmpty(sImage)) sImage = pGetFile(path, sTemplateName, ".gif");
            if (String.IsNullOrEmpty(sImage)) sImage = pGetFile(path, sTemplateName, ".png");

            XPathDocument doc;
            XmlReaderSettings settings = new XmlReaderSettings();
            // DTDs are ignored and no resolver is set, so reading the .apx does not fetch external
            // entities.
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.XmlResolver = null;
            using (XmlReader reader = XmlReader.Create(apx, settings))
            {
                doc = new XPathDocument(reader);
            }
            XPathNavigator nav = doc.CreateNavigator();
            // These four nodes are required. A missing node makes SelectSingleNode return null and
            // .Value throw, and pLoadSingleTemplate catches that and skips the template.
            string sModelName = nav.SelectSingleNode("Configuration/Name").Value;
            string sDescription = nav.SelectSingleNode("Configuration/Description").Value;
            string sModel = nav.SelectSingleNode("Configuration/Model").Value;
            string sUser = nav.SelectSingleNode("Configuration/User").Value;

            // Older version template may not have these information, so we need to
            // check null
            XPathNavigator nodeTI =  nav.SelectSingleNode("Configuration/TemplateInfo");
            string sRevision = "0.0";
            string sGUID = "" ;
            if (nodeTI != null)
            {
                // XPathNavigator.GetAttribute returns an empty string for a missing attribute. So
                // a node that is present but has no Revision replaces "0.0" with "".
                sRevision = nodeTI.GetAttribute("Revision", "");
                sGUID = nodeTI.GetAttribute("GUID", "");
            }

            TemplateInfo ti = new TemplateInfo(sModelName, sModel, sDescription, sUser,
                path,
                apx, sDoc,
                sIco, sImage, sRevision, sGUID);
            return ti;
        }

        private void pLoadTemplates(string catPath, List<TemplateInfo> oTemplates) 
        {
            string [] directories = Directory.GetDirectories(catPath);
            foreach (string directory in directories)
            {
                // Only the category's immediate subfolders are scanned, and only for .apx files
                // placed directly inside them. Folders without any .apx file are ignored.
                string[] apxFiles = Directory.GetFiles(directory, "*.apx");
                if (apxFiles.Length > 0)
                {
                    // Assume the first App is the main App.
                    string sAPX = apxFiles[0];
                    // Directory.GetFiles does not guarantee any order, so the file treated as main
                    // depends on what the file system returns.
                    pLoadSingleTemplate(directory, sAPX, oTemplates, apxFiles.Length);
                }
            }
        }

        private void pLoadSingleTemplate(string path,
            string apx, List<TemplateInfo> oTemplates, int numberOfApx)
        {
            // Any exception while reading files, parsing the XML or listing skins drops this one
            // template silently, and loading continues with the next folder.
            try
            {
                TemplateInfo ti = GetTemplateInfo(path, apx);
                // A folder with several .apx files is still listed, but it is marked as not valid.
                ti.IsValidTemplate = numberOfApx == 1;
                pLoadSkins(path, ti);
                oTemplates.Add(ti);
            }
            catch { }
        }

        private void pLoadSkins(string path, TemplateInfo ti)
        {
            string sSkins = Path.Combine(path, "Skins");
            if (Directory.Exists(sSkins))
            {
                string[] skinsFolders = Directory.GetDirectories(sSkins);
                if (skinsFolders != null && skinsFolders.Length > 0)
                {
                    foreach (string skin in skinsFolders)
                    {
                        string[] skinsFiles = Directory.GetFiles(skin, "*.skc");
                        foreach (string s in skinsFiles) {
                            ti.Skins.Add(s);
                        }
                    }
                }
            }
        }

        private string pGetFile(string path, string fileName, string ext)
        {
            // The name plus extension is used as the search pattern. A path is returned only when
            // exactly one file matches, and otherwise the result is "".
            string [] aFiles= Directory.GetFiles(path, fileName+ext);
            string sFile = "";
            if (aFiles != null && aFiles.Length == 1) {
                sFile = aFiles[0];
            }
            return sFile;
        }
    }
}
