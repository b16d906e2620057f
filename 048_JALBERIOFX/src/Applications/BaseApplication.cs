using System;

namespace JALBERIO.FX.Applications
{
    /// <summary>
    /// Base of the device applications: holds the export stream the application was last compiled to.
    /// </summary>
    [Serializable]
    public abstract class BaseApplication
    {
        private string m_strExportStream;

        /// <summary>
        /// Gets and sets the compiled export (hex) of the application; null until it is compiled.
        /// </summary>
        public string ExportStream
        {
            get { return m_strExportStream; }
            set { m_strExportStream = value; }
        }
    }
}
