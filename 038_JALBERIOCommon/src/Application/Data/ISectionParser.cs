using System;

using System.Xml.XPath;

namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// System sections in APD-File.
    /// Each section within the APD-File is uniquely identified by its ApdSectionID.
    /// </summary>
    public enum eApdSectionID
    {
        /// <summary>
        /// Values start at zero and follow declaration order, so inserting a member shifts every
        /// later value.
        /// </summary>
        ApplicationHeader = 0,
        DeviceApplications,
        NetworkProfile,
        N2Profile,
        LONProfile,
        BACnetProfile,
        Services,
        HwResources,
        AddressBook,
        Events,
        Trends,
        Displays,
        GatewayDevices,
        Conditions,
        Export,
        Template,
        DeviceNetworkStructure,
    }

    /// <summary>
    /// Interface for section parsers. Section parsers are responsible for
    /// loading a section from APD-File, always specified by its APD-Section ID,
    /// from XML to the builder, which is the UnknownBuilder (IUnknownBuilder).
    /// </summary>
    public interface ISectionParser
    {
        /// <summary>
        /// The APD-Section ID of the section the section parser is responsible for
        /// </summary>
        eApdSectionID ApdSectionID { get; }

        /// <summary>
        /// The parser version this parser expects
        /// </summary>
        Version FromVersion { get; }

        /// <summary>
        /// The parser version this parser expects
        /// </summary>
        Version ToVersion { get; }

        /// <summary>
        /// Parses a document from a XPath Document to the unkown builder
        /// </summary>
        /// <param name="oXPathDocument">XPath document containing the complete document</param>
        /// <param name="oUnknownBuilder">Unknown builder</param>
        /// <param name="oParseContext">Context information</param>
        void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler);
    }
}
