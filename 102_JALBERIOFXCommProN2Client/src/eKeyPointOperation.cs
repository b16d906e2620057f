namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Release undoes an earlier override on a point.
    /// </summary>
    public enum eKeyPointOperation
    {
        KEY_POINT_READ,
        KEY_POINT_WRITE,
        KEY_POINT_OVERRIDE,
        KEY_POINT_RELEASE,

        // Members the callers use under these names.
        Read = KEY_POINT_READ,
        Write = KEY_POINT_WRITE,
        Override = KEY_POINT_OVERRIDE,
        Release = KEY_POINT_RELEASE
    }
}
