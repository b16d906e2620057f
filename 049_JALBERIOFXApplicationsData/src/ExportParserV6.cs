/*
 * Declares an Export-section parser for document versions from 6.0.0 with no practical upper
 * bound. Its Parse does not read the document: every call throws a general Exception.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Exceptions;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the Export. section of an XML file.
    /// </summary>
    public class ExportParserV6 : ISectionParser
    {
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Export; }
        }

        public Version FromVersion
        {
            get { return new Version(6, 0, 0); }
        }

        public Version ToVersion
        {
            get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
        }

        /// <summary>
        /// Declared virtual, so a derived parser can replace this body, which only throws.
        /// </summary>
        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder,
            IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
