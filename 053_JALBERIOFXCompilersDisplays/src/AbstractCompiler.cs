/*
 * Base for area compilers that stores the display application and a log flag given at
 * construction, and leaves compilation and both log formats to subclasses. GetLog picks which
 * subclass log builder to call from the requested type.
 */
using System.Text;
using System.Xml.Serialization;

using JALBERIO.FX.Displays.Interfaces;
using JALBERIO.FX.Displays.Interfaces.Compilers;

namespace JALBERIO.FX.Compilers.Displays
{
    public abstract class AbstractCompiler : IAreaCompiler
    {
        #region Attributes

        #region Protected

        protected IDisplayApplication _application;
        /// <summary>
        /// Set by the constructor; Compile receives its own separate logEnabled argument.
        /// </summary>
        protected bool _logEnabled;

        #endregion

        #endregion
        #region Public Methods

        public abstract StringBuilder Compile(bool logEnabled);

        #endregion
        #region Constructors

        public AbstractCompiler(IDisplayApplication app, bool logEnabled)
        {
            _application = app;
            _logEnabled = logEnabled;
        }
        #endregion

        #region IAreaCompiler implementation

        public System.Text.StringBuilder GetLog(JALBERIO.FX.Displays.Interfaces.Compilers.LogTypeEnum type)
        {
            // Only XML goes to the XML builder; every other value, including an undefined enum
            // value, falls through to the textual log.
            if (type == LogTypeEnum.XML)
                return _getXMLLog();
            else return _getTextualLog();
        }

        /// <summary>
        /// Virtual so subclasses can react to a new application; the base only replaces the stored
        /// reference.
        /// </summary>
        public virtual void SetApplication(JALBERIO.FX.Displays.Interfaces.IDisplayApplication app)
        {
            _application = app;
        }
        #endregion

        #region Abstracts

        protected abstract StringBuilder _getXMLLog();

        protected abstract StringBuilder _getTextualLog();

        #endregion
    }
}
