/*
 * Text codes passed to StringToHex: None 0x00, Ascii 0x02, Unicode 0x04.
 */
namespace JALBERIO.Common.Displays.Compilers
{
    public enum TextCodeEnum
    {
        None = 0x00,
        Ascii = 0x02,
        Unicode = 0x04,
    }
}
