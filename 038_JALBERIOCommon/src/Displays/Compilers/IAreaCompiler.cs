/*
 * Compiles one area of a display application given through SetApplication, with optional logging,
 * and returns the log in a chosen eLogFormat.
 */
using System.Text;

using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.Common.Displays.Compilers
{
    public interface IAreaCompiler
    {
        StringBuilder Compile(bool logEnabled);

        StringBuilder GetLog(eLogFormat type);

        void SetApplication(IDisplayApplication app);
    }
}
