/*
 * Converts numbers, characters and strings into hexadecimal text with a given number of places or
 * a given text code.
 */
namespace JALBERIO.Common.Displays.Compilers
{
    public interface ICompilableCharactersInfo
    {
        string ToHex(long value, int places);

        string ToHex(char c, int places);

        string StringToHex(string s, TextCodeEnum pos, bool eos);
    }
}
