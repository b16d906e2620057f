/*
 * Exposes the DBVersion string of a display model; IDisplay extends this interface.
 */
namespace JALBERIO.Common.Displays.Compilers
{
    public interface ICompilableDisplay
    {
        string DBVersion { get; }
    }
}
