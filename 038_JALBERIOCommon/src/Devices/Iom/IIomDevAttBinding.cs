/*
 * A binding whose BindingType is read-only while its protocol and mode values can be reassigned.
 */
namespace JALBERIO.Common.Devices.Iom
{
    public interface IIomDevAttBinding
    {
        string BindingType { get; }

        string ProtocolValue { get; set; }

        string ModeValue { get; set; }
    }
}
