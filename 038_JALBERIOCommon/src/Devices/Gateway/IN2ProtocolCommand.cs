/*
 * Describes an N2 protocol command by numeric ID and description; ToEnum gives the matching
 * eN2ProtocolCommand.
 */
using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    public interface IN2ProtocolCommand
    { 
        int ID { get; }
        string Description { get; }

        eN2ProtocolCommand ToEnum();
    }
    

}
