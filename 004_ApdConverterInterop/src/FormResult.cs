namespace ApdConverterInterop
{
    /// <summary>
    /// What FrmApdConverter did with the file, as LaunchConverter returns it.
    /// </summary>
    public enum FormResult
    {
        ConversionDone = 0,
        ConversionFails,
        ConversionCanceled
    }
}
