/*
 * Packages a chosen TemplateInfo for the ApplicationFromTemplate tab model. It keeps the
 * template's main .apx path, an optional ApdToSync path, and a snapshot of the template's skin
 * file paths taken when the object is built.
 */
using System;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    class ApplicationFromTemplateResult : Result, IApplicationFromTemplateResult
    {
        string m_ApxFile;
        string m_ApdToSync;
        string[] m_SkinFiles;

        /// <summary>
        /// Builds the result with no sync file, so ApdToSync is null.
        /// </summary>
        public ApplicationFromTemplateResult(TemplateInfo ti)
            : this(ti, null)
        {
        }

        public ApplicationFromTemplateResult(TemplateInfo ti, string apdToSync) 
            : base(eTabModel.ApplicationFromTemplate)
        {
            m_ApxFile = ti.FileApx;
            int nrSkins = ti.Skins.Count;

            // Skin paths are copied into a new array, so later changes to ti.Skins do not affect
            // SkinFiles. The getter still returns this array itself, so callers can overwrite its
            // entries.
            m_SkinFiles = new String[nrSkins];
            for (int i = 0; i < nrSkins; i++)
            {
                m_SkinFiles[i] = ti.Skins[i];
            }
            m_ApdToSync = apdToSync;
        }

        #region IApplicationFromTemplateResult Members

        public string ApxFile
        {
            get { return m_ApxFile; }
        }

        public string ApdToSync
        {
            get { return m_ApdToSync; }
        }

        public string[] SkinFiles
        {
            get { return m_SkinFiles; }
        }

        #endregion
    }
}
