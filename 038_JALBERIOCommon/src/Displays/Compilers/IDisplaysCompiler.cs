/*
 * Compiles a display application given through SetupApplication, either into one string or into
 * one string per area, with optional logging that GetLog returns.
 */
using System.Text;

using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.Common.Displays.Compilers
{
    public interface IDisplaysCompiler
    {
        void SetupApplication( IDisplayApplication app );

        string Compile( bool enableLogger );

        string[] CompileSplittedAreas( bool enableLogger );

        StringBuilder GetLog( eLogFormat type );
    }
}
