using System.Text;

namespace JALBERIO.FX.Compilers.BACnet.Interfaces
{
    /// <summary>
    /// Compiles objects and services into hex output, either as separate fixed and variable areas
    /// or as one combined area.
    /// </summary>
    public interface IBACnetCompiler
    {// Funcions públiques ============================================================================================================
        /// <summary>
        /// Compila una aplicació representada per l'objecte IBACnetCompilerInfo
        /// </summary>
        /// <param name="CompilerInfo"></param>
        /// <param name="EnableLogger"></param>
        /// <param name="FixedAreaExport"></param>
        /// <param name="VariableAreaExport"></param>
        void Compile(IBACnetCompilerInfo CompilerInfo, bool EnableLogger, ref StringBuilder FixedAreaExport, ref StringBuilder VariableAreaExport);
        
        void Compile(IBACnetCompilerInfo CompilerInfo, bool EnableLogger, ref StringBuilder BACnetAreaExport);
    
        /// <summary>
        /// Returns the log gathered during compilation when EnableLogger was set.
        /// </summary>
        StringBuilder GetCompilingLog();
    }
}
