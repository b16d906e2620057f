/*
 * Compiles one area of a display application and reports its log as text or XML.
 */
using System.Text;

namespace JALBERIO.FX.Displays.Interfaces.Compilers
{
    public interface IAreaCompiler
    {
        StringBuilder Compile(bool logEnabled);

        StringBuilder GetLog(LogTypeEnum type);

        void SetApplication(IDisplayApplication app);
    }
}
