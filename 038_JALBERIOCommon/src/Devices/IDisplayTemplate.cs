/*
 * A display template with name, firmware and database versions, mode, mandatory flag, event
 * history and modem support, and EESize.
 */
namespace JALBERIO.Common.Devices
{
    public interface IDisplayTemplate
    {
        string Name { get; }
        string FWversion { get; }
        eFXDisplayMode Mode { get; }
        string DBVersion { get; }
        bool Mandatory { get; }
        bool IsEventHistorySupported { get; }
        bool IsModemSupported { get; }
        int EESize { get; }
    }
}
