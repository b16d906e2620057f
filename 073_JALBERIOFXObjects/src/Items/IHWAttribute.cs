using JALBERIO.Common.Items;

namespace JALBERIO.FX.Objects.Items
{
    /// <summary>
    /// Hardware attribute of a hardware object, as both the C# items and the VB object builder's items
    /// carry it: the device-dependent text tells a channel from a sensor setup.
    /// </summary>
    public interface IHWAttribute : IAttribute
    {
        string DeviceDependent { get; }
        bool IsChannel { get; }
        bool IsSensorSetup { get; }
    }
}
