using FXIf = JALBERIO.FX.Profiles.BACnet.Interfaces;
using BACCore = JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet.Documentation
{
    /// <summary>
    /// Holds no state and has no members beyond the constructor.
    /// </summary>
    internal class DocumentationBuilder
    {
        public DocumentationBuilder()
        {
        }
    }
}
