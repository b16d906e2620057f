/*
 * Compiles a whole display application to a string; IDisplayApplication.AcceptCompiler takes this
 * compiler.
 */
using System.Text;

namespace JALBERIO.FX.Displays.Interfaces.Compilers
{
    public interface IDisplaysCompiler
    {
        void SetupApplication(IDisplayApplication app);

        string Compile(bool enableLogger);

        StringBuilder GetLog(LogTypeEnum type);
    }
}
