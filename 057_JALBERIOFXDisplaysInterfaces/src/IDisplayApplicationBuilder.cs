using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Defines a builder for a Display Application.
    /// </summary>
    public interface IDisplayApplicationBuilder
    {
        /// <summary>
        /// Builds a display application from its serialized version.
        /// </summary>
        /// <param name="displayApplicationStream">The serialized display application.</param>
        IDisplayApplication Build(string displayApplicationStream, string controlApplicationStream);

        /// <summary>
        /// Builds a display application from some informations.
        /// </summary>
        /// <param name="displayName">The name of the display.</param>
        /// <param name="fwVersion">The firmware version.</param>
        /// <param name="language">The language.</param>
        IDisplayApplication Build(string displayName, string fwVersion, string language, string controlApplicationStream, FXDisplayMode type);

        /// <summary>
        /// Serialize the Display Application passed as parameter.
        /// </summary>
        /// <param name="app"> The Display Application to serialize.</param>
        string Serialize(IDisplayApplication app);

        /// <summary>
        /// Remap the keys of the listed application parts.
        /// </summary>
        /// <param name="displApplStream">The application in stream.</param>
        /// <param name="mappingDictionary">The dictionary containing old keys and new keys. 
        /// Specifies the old key as keys of the dictionary und new keys as values.</param>
        string RemapKeys(string displApplStream, ICompilingDictionary mappingDictionary);        
    }
}
