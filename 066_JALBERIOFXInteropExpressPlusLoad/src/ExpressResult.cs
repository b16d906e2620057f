/*
 * Defines an exception type and four serializable result classes that carry an integer status
 * code, with some adding operation-specific data such as an application file path, template
 * metadata or output and documentation preferences. Each result class implements IExpressResult
 * and exposes a Status property. The AutoDual class-interface attribute generates a dual COM class
 * interface, so COM clients can reach these members both through late binding and through a
 * vtable.
 */
using System;

using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector;

namespace JALBERIO.FX.Interop.ExpressPlusLoader {
    /// <summary>
    /// Both constructors pass straight through to ApplicationException, and the second one keeps
    /// the underlying failure available as InnerException.
    /// </summary>
    public class ExpressProxyException : System.ApplicationException
    {
        public ExpressProxyException(string message)
            : base(message)
        {
        }
        public ExpressProxyException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }

    // ==========================================================================
    #region << AppFromTemplateResult >>
    // ==========================================================================

    [Serializable]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class AppFromTemplateResult : IAppFromTemplateResult, IExpressResult
    {
        private string _targetAdpFile;
        private int _status;

        /// <summary>
        /// Stores the status and file path exactly as given, with no validation, so a null path
        /// stays null.
        /// </summary>
        public AppFromTemplateResult(int s, string res)
        {
            _status = s;
            _targetAdpFile = res;
        }

        /// <summary>
        /// Starts with status 2 and an empty, non-null path. Both values can be replaced later
        /// through the public setters.
        /// </summary>
        public AppFromTemplateResult()
        {
            _status = 2;
            _targetAdpFile = string.Empty;
        }

        public int Status
        {
            get { return _status; }
            set { _status = value; }
        }

        public string ApplicationFile
        {
            get { return _targetAdpFile; }
            set { _targetAdpFile = value; }
        }
    }

    // ==========================================================================
    #endregion

    // ==========================================================================

    #region << CreateAppTemplateResult >>
    // ==========================================================================

    [Serializable]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CreateAppTemplateResult : ICreateAppTemplateResult, IExpressResult
    {
        private int _status;
        private string m_name;
        private string m_category;
        private string m_model;
        private string m_author;
        private string m_revision;
        private string m_Description;

        /// <summary>
        /// Copies every metadata value from res once, so later changes to res do not show up here.
        /// A null res throws on its first member access. Revision is turned into text through its
        /// own ToString, so its format depends on that type.
        /// </summary>
        public CreateAppTemplateResult(ICreateTemplateResult res)
        {
            m_author = res.Author;
            m_category = res.Category;
            m_Description = res.Description;
            m_model = res.Model;
            m_name = res.Name;
            m_revision = res.Revision.ToString();
        }

        /// <summary>
        /// _status is never assigned in this class, so Status always reads as the int default, 0.
        /// </summary>
        public int Status
        {
            get { return _status; }
        }

        /// <summary>
        /// These getter-only properties return the values captured at construction, and no member
        /// of this class can change them afterwards.
        /// </summary>
        public string Name
        {
            get { return m_name; }
        }

        public string Category
        {
            get { return m_category; }
        }

        public string Model
        {
            get { return m_model; }
        }

        public string Author
        {
            get { return m_author; }
        }

        public string Revision
        {
            get { return m_revision; }
        }

        public string Description
        {
            get { return m_Description; }
        }
    }
    // ==========================================================================
    #endregion
    // ==========================================================================

    // ==========================================================================
    #region << ExpressResult >>
    // ==========================================================================

    [Serializable]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class ExpressResult : IExpressResult
    {
        private int _status;

        /// <summary>
        /// Holds nothing but the status, which cannot change after construction because Status has
        /// no setter.
        /// </summary>
        public ExpressResult(int s)
        {
            _status = s;
        }

        public int Status
        {
            get { return _status; }
        }
    }

    // ==========================================================================
    #endregion
    // ==========================================================================

    // ==========================================================================
    #region << AppWizardsPreferencesResult >>
    // ==========================================================================

    [Serializable]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class AppWizardsPreferencesResult : IAppWizardsPreferencesResult, IExpressResult
    {
        private int _status;
        private string _outputPath;
        private int _reqProtocolFiles;
        private bool _requiredProtocolDocumentation;
        private bool _requiredHwIODocumentation;
        private bool _requiredCompleteDocumentation;

        /// <summary>
        /// Sets only the status. OutputPath stays null, the int value stays 0 and all three flags
        /// stay false until their setters are called.
        /// </summary>
        public AppWizardsPreferencesResult(int s)
        {
            _status = s;
        }

        /// <summary>
        /// Uses status 2 as its default, the same value the parameterless AppFromTemplateResult
        /// constructor uses.
        /// </summary>
        public AppWizardsPreferencesResult()
        {
            _status = 2;
        }

        public int Status
        {
            get { return _status; }
            set { _status = value; }
        }

        public string OutputPath
        {
            get { return _outputPath; }
            set { _outputPath = value; }
        }

        /// <summary>
        /// Stored as an int rather than a bool like the documentation flags below, and assigned
        /// without any range check.
        /// </summary>
        public int RequiredProtocolSupportFile
        {
            get { return _reqProtocolFiles; }
            set { _reqProtocolFiles = value; }
        }

        public bool RequiredProtocolDocumentation
        {
            get { return _requiredProtocolDocumentation; }
            set { _requiredProtocolDocumentation = value; }
        }

        public bool RequiredHwIODocumentation
        {
            get { return _requiredHwIODocumentation; }
            set { _requiredHwIODocumentation = value; }
        }

        public bool RequiredCompleteDocumentation
        {
            get { return _requiredCompleteDocumentation; }
            set { _requiredCompleteDocumentation = value; }
        }
    }

    // ==========================================================================
    #endregion
    // ==========================================================================
}
