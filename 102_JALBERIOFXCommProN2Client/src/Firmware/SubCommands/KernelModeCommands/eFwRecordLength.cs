/*
 * Record sizes in bytes for kernel-mode firmware records: 128 or 32.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware.SubCommands.KernelModeCommands
{
    public enum eFwRecordLength
    {
        eFWRecordLength_0x80 = 128,
        eFWRecordLength_0x20 = 32
    }
}
