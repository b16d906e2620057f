/*
 * Holds the details for a new template under the NewTemplate tab model. The fields are taken from
 * strings as given. The revision text is parsed into a System.Version, and the default of 1.0.0 is
 * kept when parsing fails.
 */
using System;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    internal class CreateTemplateResult : Result, ICreateTemplateResult
    {
        string m_name;
        string m_category;
        string m_model;
        string m_author;
        System.Version m_revision = new System.Version(1,0,0);
        string m_Description;

        /// <summary>
        /// sUser becomes Author. The other arguments map to the properties of the same names.
        /// </summary>
        public CreateTemplateResult(string sName, string sCategory, string sModel, string sDescription, string sUser, string sRevision)
            : base(eTabModel.NewTemplate)
        {
            m_name = sName;
            m_category = sCategory;
            m_model = sModel;
            m_author = sUser;
            // System.Version throws on null, empty, a single number or non-numeric text, and the
            // empty catch keeps the 1.0.0 default. For example, "2.3" gives Major 2, Minor 3 and
            // Build -1, while "abc" or "2" leave 1.0.0.
            try
            {
                m_revision = new System.Version(sRevision);
            }
            catch { }
            m_Description = sDescription;
        }

        #region ICreateTemplateResult Members

        public string Name
        {
            get { return m_name; }
        }

        public string Category
        {
            get { return m_category;}
        }

        public string Model
        {
            get { return m_model; }
        }

        public string Author
        {
            get { return m_author; }
        }

        public System.Version Revision
        {
            get { return m_revision; }
        }

        public string Description
        {
            get { return m_Description; }
        }

        #endregion
    }
}
