/*
 * Gets and sets an offset string for each eDBTableType.
 */
namespace JALBERIO.Common.Displays.Compilers
{
    public interface ICompile
    {
        string GetOffset( eDBTableType type );

        void SetOffset( eDBTableType type, string offset );
    }
}
