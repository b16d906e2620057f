/*
 * Describes a binding with a read-only type and two settable string values, one for protocol and
 * one for mode.
 */
namespace JALBERIO.Common.Devices.Gateway
{
    public interface IGwDevAttBinding
    {
        string BindingType { get; }
        string ProtocolValue
        {
            get;
            set;
        }
        string ModeValue {
            get;
            set;
        }        
    }
}
