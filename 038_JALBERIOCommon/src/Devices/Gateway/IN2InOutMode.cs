/*
 * Describes an N2 input/output mode by numeric ID and description, and converts it to eN2PollMode.
 */
using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    public interface IN2InOutMode
    {
        int ID { get; }
        string Description { get; }

        eN2PollMode ToEnum();
    }




}
