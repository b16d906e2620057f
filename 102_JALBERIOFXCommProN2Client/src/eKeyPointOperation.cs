/*
 * Keys for point operations: read, write, override and release.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eKeyPointOperation
    {
        KEY_POINT_READ,
        KEY_POINT_WRITE,
        KEY_POINT_OVERRIDE,
        KEY_POINT_RELEASE,
    }
}
