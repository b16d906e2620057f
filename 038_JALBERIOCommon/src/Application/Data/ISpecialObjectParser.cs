using System;
using System.Xml.XPath;

using JALBERIO.Common.Macro;

namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Interface for special object parser.
    /// Since the generic device application parser isn't knowing the FWVersion_Dimensions of
    /// IO6, XTSys and XPSys, these special objects are parsed in a separate way. These
    /// special object parsers are responsible for parsing such special objects.
    /// The special object parsers are the last instance and parser for loading a single
    /// object from the APD-File.
    /// </summary>
    public interface ISpecialObjectParser
    {
        /// <summary>
        /// The object software ID
        /// </summary>
        string ObjectSoftwareID { get; }

        /// <summary>
        /// Parser version this parser expects
        /// </summary>
        Version FromVersion { get; }

        /// <summary>
        /// Parser version this parser expects
        /// </summary>
        Version ToVersion { get; }

        /// <summary>
        /// Parses an object from an XML-file
        /// </summary>
        /// <param name="oHandleContainer">Handle to container, into which that this newly created special object should be inserted</param>
        /// <param name="strObjectKey">The permanent unique ID key of that special object</param>
        /// <param name="oXPathNavigator">XPath navigator that should a handle to the XML node that represents that object</param>
        /// <param name="oDeviceAppsBuilder">This is needed to load the items belonging to this special object</param>
        /// <returns>Handle to the newly created device application</returns>
        IHandle<IApplicationElement> Parse(IHandle<IContainerElement> oHandleContainer, string strObjectKey,
                                           XPathNavigator oXPathNavigator,
                                           IDeviceAppsBuilder oDeviceAppsBuilder);
    }
}
