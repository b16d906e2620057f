/*
 * Reads the GUID and Revision attributes of Configuration/TemplateInfo in format 5.0.0 and later
 * documents and passes both to the template info builder in a single AddInfo call. Any exception
 * raised while reading the node or adding the info is rethrown as InvalidSectionParserException.
 */
using System.Xml.XPath;

using JALBERIO.Common.Application.Data;

namespace JALBERIO.FX.Applications.Data
{
    public class TemplateInfoParser : ISectionParser
    {
        #region Private fields
        /// <summary>
        /// An XPath from the document root; the two constants below name attributes on that node.
        /// </summary>
        private const string XML_TEMPLATEINFO = "Configuration/TemplateInfo";
        private const string XML_ATT_REVISION = "Revision";
        private const string XML_ATT_GUID = "GUID";
        #endregion

        #region ISectionParser Members
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Template; }
        }

        public System.Version FromVersion
        {
            get { return new System.Version(5, 0, 0); }
        }

        public System.Version ToVersion
        {
            get { return new System.Version(int.MaxValue, int.MaxValue, int.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            ITemplateInfoBuilder builder = oUnknownBuilder.QueryInterface<ITemplateInfoBuilder>();

            if (builder == null)
                return;

            // This event is raised before the try block, so an exception thrown by the handler
            // reaches the caller unwrapped.
            if (oParseEventHandler != null)
                oParseEventHandler.HandleEvent(eParseEvent.DeviceApplicationsBegin, 0);

            try
            {
                XPathNavigator xNav = oXPathDocument.CreateNavigator();
                XPathNavigator templateInfoNav = xNav.SelectSingleNode(XML_TEMPLATEINFO);

                // A document without TemplateInfo adds nothing and raises no error.
                if (templateInfoNav != null)
                {
                    string guidAttrib = templateInfoNav.GetAttribute(XML_ATT_GUID, "");                    
                    string revision = templateInfoNav.GetAttribute(XML_ATT_REVISION, "");
                    builder.AddInfo(guidAttrib, revision);
                }
            }
            catch (System.Exception ex)
            {
                // The caught exception is kept as the inner exception, so the original cause stays
                // available.
                throw new InvalidSectionParserException("Errors occured in TemplateInfoParser", ex);
            }
        }
        #endregion
    }
}
