using System.Xml;

using JALBERIO.Common.Application.Display;
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Offers method to create a <see cref="JALBERIO.Common.Displays.IDisplayApplication"/>
    /// </summary>
    [Factory]
    public interface IDisplayApplicationFactory
    {
        /// <summary>
        /// Create a display application from a specific template
        /// </summary>
        /// <param name="oDisplayTemplate">The template to use</param>
        /// <param name="strLanguage">The language of the application</param>
        /// <param name="oDisplayControlApplication">The controller where the application belongs to</param>
        /// <param name="FXDisplayMode">The display mode of the firmware in FXM or FXR mode</param>
        /// <returns>A display application</returns>
        IDisplayApplication CreateDisplayApplication(IDisplayTemplate oDisplayTemplate, string strLanguage, IDisplayControlApplication oDisplayControlApplication, eFXDisplayMode FXDisplayMode);

        /// <summary>
        /// Create a display application from a database
        /// </summary>
        /// <param name="oXmlNode">The database to use</param>
        /// <param name="oDisplayControlApplication">The controller where the application belongs to</param>
        /// <returns>A display application</returns>
        IDisplayApplication CreateDisplayApplication(XmlNode oXmlNode, IDisplayControlApplication oDisplayControlApplication);
        /// <summary>
        /// Creates the serializer that matches applications from this factory.
        /// </summary>
        IDisplayAppSerializer CreateDisplayAppSerializer();
    }
}
