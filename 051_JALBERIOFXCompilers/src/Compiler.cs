/*
 * Translates an application into a firmware database and links that database into an APD XML node.
 * The constructor picks a Translator by format. Compile runs the whole translation and stores the
 * resulting FwDatabase. GetResult either links that database into XML or returns it as is, and
 * GetLoggingInfo builds a log stream from it. Compile must run first, because both read the stored
 * database, which stays null until then.
 */
using System.IO;
using System.Xml;

using JALBERIO;

using JALBERIO.FX.Common;
using JALBERIO.FX.Compilers;
using JALBERIO.FX.Compilers.Objetcs;
using JALBERIO.FX.Common.Database;
using JALBERIO.FX.Compilers.Translators;
using JALBERIO.FX.Compilers.BACnet; //bacnet
using JALBERIO.FX.Compilers.Loggers; //bacnet

using IDBTable		= JALBERIO.Common.Application.Compiler.IDBTable;

using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;

using JALBERIO.Common.Types;

using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;

using JALBERIO.Common.Network;

using JALBERIO.Common.Network.LON;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers
{
	public class Compiler : IApplicationCompiler, ILogSource
	{
		private Translator m_Translator;
        private IApplication m_Application;
        private FwDatabase m_TranslatedDB = null;

		/// <summary>
		/// Uses the application's own CDBFormat as the format to compile for.
		/// </summary>
		public Compiler(IApplication application)
            :this(application.CDBFormat,application)
		{ }

        public Compiler(eCDBApplicationFormat forcedFormat,IApplication application)
        {
            m_Application = application;
            CreateTranslator(forcedFormat);
        }

        /// <summary>
        /// Runs from the base constructor, so an override executes before any derived constructor
        /// body has run.
        /// </summary>
        protected virtual void CreateTranslator(eCDBApplicationFormat forcedFormat)
        {
            switch (forcedFormat)
            {
                case eCDBApplicationFormat.Distributed:
                    // Every translator is built for the first device application, so the
                    // application needs at least one.
                    m_Translator = new DistributedTranslator(m_Application, m_Application.DeviceApplications[0],forcedFormat);
                    break;

                case eCDBApplicationFormat.Intermediate:
                    // Intermediate and standalone pass false as the slave flag; only these three
                    // formats get a translator.
                    m_Translator = new IntermediateTranslator(m_Application, m_Application.DeviceApplications[0], false,forcedFormat);
                    break;

                case eCDBApplicationFormat.Standalone:
                    m_Translator = new StandaloneTranslator(m_Application, m_Application.DeviceApplications[0], false,forcedFormat);
                    break;
                default:
                    break;
            }
        }

        public void ForceApplicationID(string guuid)
        {
            m_Translator.ForceApplicationID(guuid);
        }

        /// <summary>
        /// Hands the value to the translator, which keeps it in place of its default customer ID of
        /// "0".
        /// </summary>
        public virtual void ForceCustomerID(string customerId)
        {
            m_Translator.ForceCustomerID(customerId);
        }

		public virtual void Compile()
		{
			m_Translator.TranslateAll();
            // Stored for GetResult and GetLoggingInfo; calling Compile again replaces it with a
            // fresh translation.
            m_TranslatedDB = (FwDatabase)m_Translator.GetResult();
		}

        /// <summary>
        /// Only Apd produces a node; any other file format returns null.
        /// </summary>
        public virtual XmlNode GetResult(eFileFormat resultType)
        {
            XmlNode oResultNode = null;

            switch (resultType)
            {
                case eFileFormat.Apd:
                    oResultNode = pCreateApdNode();
                    break;
                default:
                    break;
            }

            return oResultNode;
        }

        /// <summary>
        /// DB returns the linked APD XmlNode boxed as object, FwDatabase returns the unlinked
        /// translated database, and any other value returns null.
        /// </summary>
        public object GetResult(eResultFormat resultFormat)
        {
            object oResult = null;

            switch (resultFormat)
            {
                case eResultFormat.DB:
                    oResult = GetResult(eFileFormat.Apd);
                    break;
                case eResultFormat.FwDatabase:
                    oResult = m_TranslatedDB;
                    break;
                default:
                    break;
            }

            return oResult;
        }

        /// <summary>
        /// Only Xml and Txt select a logger, each reading the database from the last Compile.
        /// </summary>
        public Stream GetLoggingInfo(eLogFormat LogFormat)
        {
            Stream oLoggingInfo = null;

            Logger oLogger = null;

            switch (LogFormat)
            {
                case eLogFormat.Xml:
                    oLogger = new XmlLogger(m_TranslatedDB);
                    break;
                case eLogFormat.Txt:
                    oLogger = new TxtLogger(m_TranslatedDB);
                    break;
                default:
                    break;
            }

            oLoggingInfo = oLogger.GetLoggingInfo(LogFormat);

            return oLoggingInfo;
        }

        #region private

        /// <summary>
        /// Chooses the linker from the format recorded in the translated database, not from the
        /// application's format, and links again on every call.
        /// </summary>
        private XmlNode pCreateApdNode()
        {
            Linker oLinker = null;

            switch (m_TranslatedDB.DBFormat)
            {
                case eCDBApplicationFormat.Distributed:
                    oLinker = new DistributedLinker(m_TranslatedDB);
                    break;

                case eCDBApplicationFormat.Intermediate:
                    oLinker = new IntermediateLinker(m_TranslatedDB);
                    break;

                case eCDBApplicationFormat.Standalone:
                    oLinker = new StandaloneLinker(m_TranslatedDB);
                    break;
                default:
                    break;
            }

            return oLinker.Link();
        }

        #endregion private
	}
}
