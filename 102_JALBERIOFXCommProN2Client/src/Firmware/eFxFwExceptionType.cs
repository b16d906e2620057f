/*
 * Kinds of firmware failure: missing kernel, missing display calibration, unavailable procedure,
 * other.
 */
namespace JALBERIO.FXCommProN2.Client.Firmware
{    
    public enum eFxFwExceptionType
    {
        KernelMissing,
        DisplayCalMissing,
        ProcedureNotAvailable,
        GenericError
    }
}
