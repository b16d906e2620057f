namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Reads the value and status of an N2 point.
    /// </summary>
    public interface IPointReadProcedure : IProcedure
    {
    }

    /// <summary>
    /// Writes a value to an N2 point.
    /// </summary>
    public interface IPointWriteProcedure : IProcedure
    {
    }

    /// <summary>
    /// Overrides an N2 point with a value.
    /// </summary>
    public interface IPointOverrideProcedure : IProcedure
    {
    }

    /// <summary>
    /// Releases the override of an N2 point.
    /// </summary>
    public interface IPointReleaseProcedure : IProcedure
    {
    }

    /// <summary>
    /// Downloads an application to a device.
    /// </summary>
    public interface IApplicationDownloadProcedure : IProcedure
    {
    }

    /// <summary>
    /// Uploads the files of an application from a device.
    /// </summary>
    public interface IFTPApplicationUploadProcedure : IProcedure
    {
    }

    /// <summary>
    /// Downloads firmware to a device.
    /// </summary>
    public interface IFirmwareDownloadProcedure : IProcedure
    {
    }

    /// <summary>
    /// Polls the status of a device.
    /// </summary>
    public interface IDevicePollingProcedure : IProcedure
    {
    }

    /// <summary>
    /// Sets the time and date of a device.
    /// </summary>
    public interface ITimeSynchProcedure : IProcedure
    {
    }

    /// <summary>
    /// Uploads the trend data of a device.
    /// </summary>
    public interface ITrendUploadProcedure : IProcedure
    {
    }

    /// <summary>
    /// Reads the identification records of a device again.
    /// </summary>
    public interface IUpdateDeviceIDsProcedure : IProcedure
    {
    }

    /// <summary>
    /// Starts or stops the application of a device.
    /// </summary>
    public interface IForceApplicationRunStatusProcedure : IProcedure
    {
    }

    /// <summary>
    /// Opens the sub-net of a master device (pass-through).
    /// </summary>
    public interface IOpenSubNetProcedure : IProcedure
    {
    }

    /// <summary>
    /// Closes the sub-net of a master device.
    /// </summary>
    public interface ICloseSubNetProcedure : IProcedure
    {
    }

    /// <summary>
    /// Attaches a device of the sub-net.
    /// </summary>
    public interface IAttachDeviceProcedure : IProcedure
    {
    }

    /// <summary>
    /// Detaches a device of the sub-net.
    /// </summary>
    public interface IDetachDeviceProcedure : IProcedure
    {
    }

    /// <summary>
    /// Scans the sub-net of a master device for a device.
    /// </summary>
    public interface IScanSubNetDeviceProcedure : IProcedure
    {
    }
}
