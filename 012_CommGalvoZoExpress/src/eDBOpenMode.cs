/*
 * Enumerates database open modes: always clear, clear if possible, or attach.
 */
namespace CommGalvoZoExpress
{

    public enum eDBOpenMode
    {
        clearAlways = 0,
        clearIfPossible,
        attach
    }
}
