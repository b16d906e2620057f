/*
 * Describes one repository template: its descriptive metadata, the folder and companion files it
 * came from, and a list of skins. The constructor fixes every string; only IsValidTemplate and the
 * skin list can change afterwards.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    /// <summary>
    /// One template folder of the repository: its .apx, companion files and skins.
    /// </summary>
    public class TemplateInfo
    {
        string m_Name;
        string m_Model;
        string m_Description;
        string m_Author;
        string m_TemplatePath;
        string m_FileApx;
        string m_FileDoc;
        string m_FileIco;
        string m_FileImage;
        string m_Revision;
        string m_GUID;
        /// <summary>
        /// Starts true. A template set to false is still listed, but the application-from-template
        /// tab refuses it as a selection.
        /// </summary>
        bool m_IsValidTemplate = true;
        List<string> m_Skins = new List<string>();

        /// <summary>
        /// All eleven parameters are strings, so a swapped argument still compiles. Keep the order:
        /// name, model, description, author, path, .apx, doc, icon, image, revision, GUID.
        /// </summary>
        public TemplateInfo(string name, string model, string description, string author, string templatePath,
            string fileApx, string fileDoc, string fileIco, string fileImage, string revision, string guid)
        {
            m_Name = name;
            m_Model = model;
            m_Description = description;
            m_Author = author;
            m_TemplatePath = templatePath;
            m_FileApx = fileApx;
            m_FileDoc = fileDoc;
            m_FileIco = fileIco;
            m_FileImage = fileImage;
            m_Revision = revision;
            m_GUID = guid;
        }

        public string Name { get { return m_Name; } }
        public string Model { get { return m_Model; } }
        public string Description { get { return m_Description; } }
        public string Author { get { return m_Author; } }
        public string TemplatePath { get { return m_TemplatePath; } }
        public string FileApx { get { return m_FileApx; } }
        public string FileDoc { get { return m_FileDoc; } }
        public string FileIco { get { return m_FileIco; } }
        public string FileImage { get { return m_FileImage; } }
        public string Revision { get { return m_Revision; } }
        public string GUID { get { return m_GUID; } }

        public bool IsValidTemplate
        {
            get { return m_IsValidTemplate; }
            set { m_IsValidTemplate = value; }
        }

        /// <summary>
        /// Returns the live list, so skins are added directly to it rather than through a setter.
        /// </summary>
        public List<string> Skins
        {
            get { return m_Skins; }
        }

        public override string ToString()
        {
            return m_Name;
        }
    }
}
