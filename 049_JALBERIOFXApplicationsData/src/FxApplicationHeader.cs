/*
 * Stores the Configuration values of an application file, passed in as strings, and turns the tool
 * text, file version and modification date into typed values in the constructor. A bad version or
 * date string makes the constructor throw, so no header is created. Most properties can be set
 * afterwards. Code, LastModification, Device, FwVersion and SysLib are fixed at construction, and
 * GUUID is a constant.
 */
using System;
using System.Globalization;

using JALBERIO.Common.Application;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Header of an FX application: the Configuration fields of the application file.
    /// </summary>
    public class FxApplicationHeader : IApplicationHeader
    {
        private string m_strName;
        private string m_strCategory;
        private string m_strModel;
        private string m_strDescription;
        private string m_strAuthor;
        private string m_strCode;
        private string m_strTool;
        /// <summary>
        /// Null when the tool text is null or empty.
        /// </summary>
        private Version m_oToolVersion;
        private eMeasureSystem m_eUnitSystem;
        /// <summary>
        /// Null when neither a file version nor a tool is given.
        /// </summary>
        private Version m_oFileVersion;
        /// <summary>
        /// Keeps default(DateTime) when no modification text is given.
        /// </summary>
        private DateTime m_dtLastModification;
        private string m_strDevice;
        private string m_strFwVersion;
        private string m_strSysLib;

        public FxApplicationHeader(string strName, string strCategory, string strModel, string strDex, string strAuthor, string strCode, string strTool, eMeasureSystem MeasureSystem, string strDevice, string strFwVersion, string strFileVersion, string strLastModification, string sysLib)
        {
            m_strName = strName;
            m_strCategory = strCategory;
            m_strModel = strModel;
            // The description arrives as strDex.
            m_strDescription = strDex;
            m_strAuthor = strAuthor;
            m_strCode = strCode;
            m_strTool = strTool;
            m_eUnitSystem = MeasureSystem;
            m_strDevice = strDevice;
            m_strFwVersion = strFwVersion;
            m_strSysLib = sysLib;

            // The tool is "<name> <version>", as ApdManager.GetApdVersion reads it.
            if (!string.IsNullOrEmpty(strTool))
            {
                // Takes the text after the last space: "Tool 2.3.1" gives Version 2.3.1. With no
                // space, LastIndexOf returns -1, so the whole string is parsed. Text that is not a
                // version throws from the Version constructor.
                m_oToolVersion = new Version(strTool.Substring(strTool.LastIndexOf(' ') + 1));
            }
            // Without a version of its own, the file's version is the tool's (ApdManager.GetApdVersion).
            m_oFileVersion = string.IsNullOrEmpty(strFileVersion) ? m_oToolVersion : new Version(strFileVersion);
            // Uses the invariant culture, so the same text gives the same date on any machine; an
            // unparsable string throws FormatException.
            if (!string.IsNullOrEmpty(strLastModification))
            {
                m_dtLastModification = DateTime.Parse(strLastModification, CultureInfo.InvariantCulture);
            }
        }

        public string Name
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        public string Category
        {
            get { return m_strCategory; }
            set { m_strCategory = value; }
        }

        public string Model
        {
            get { return m_strModel; }
            set { m_strModel = value; }
        }

        public string Description
        {
            get { return m_strDescription; }
            set { m_strDescription = value; }
        }

        public string Author
        {
            get { return m_strAuthor; }
            set { m_strAuthor = value; }
        }

        public string Code
        {
            get { return m_strCode; }
        }

        public string Tool
        {
            get { return m_strTool; }
            set { m_strTool = value; }
        }

        public Version ToolVersion
        {
            get { return m_oToolVersion; }
            // Setting this does not update FileVersion, even when FileVersion was derived from the
            // tool.
            set { m_oToolVersion = value; }
        }

        public eMeasureSystem UnitSystem
        {
            get { return m_eUnitSystem; }
            set { m_eUnitSystem = value; }
        }

        public Version FileVersion
        {
            get { return m_oFileVersion; }
            set { m_oFileVersion = value; }
        }

        public DateTime LastModification
        {
            get { return m_dtLastModification; }
        }

        public string Device
        {
            get { return m_strDevice; }
        }

        public string FwVersion
        {
            get { return m_strFwVersion; }
        }

        /// <summary>
        /// The application file carries no guid in its header (a template's guid is held by the
        /// template, IApplicationTemplate.Guid): the compiled header's application id starts at 0,
        /// as the VB compiler writes it.
        /// </summary>
        public string GUUID
        {
            get { return "00000000"; }
        }

        public string SysLib
        {
            get { return m_strSysLib; }
        }
    }
}
