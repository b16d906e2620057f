namespace JALBERIO.Common.Items
{
    public interface IInput : IObjectItem
    {
        /// <summary>
        /// True if the Input usb-type is iInput (independent input)
        /// </summary>
        bool IsTypeDependent { get; }
        /// <summary>
        /// True for an extended input.
        /// </summary>
        bool IsExtended { get; }
    }
}
