/*
 * Holds one template category of the repository: its identifier, display name, folder path and the
 * templates found there. Only the template list changes after construction. The getter returns the
 * list itself, so templates added through it belong to this category. ToString gives the name for
 * list display.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    /// <summary>
    /// A "cat_&lt;name&gt;" folder of the repository and the templates found in it.
    /// </summary>
    public class TemplateCategory
    {
        string m_Id;
        string m_Name;
        string m_Path;
        List<TemplateInfo> m_Templates = new List<TemplateInfo>();

        public TemplateCategory(string id, string name, string path)
        {
            m_Id = id;
            m_Name = name;
            m_Path = path;
        }

        public string Id { get { return m_Id; } }
        public string Name { get { return m_Name; } }
        public string Path { get { return m_Path; } }

        public List<TemplateInfo> Templates
        {
            get { return m_Templates; }
        }

        public override string ToString()
        {
            return m_Name;
        }
    }
}
