using System.IO;
using System.Text;
using JALBERIO.FX.Interop.PLC;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 025 PLCCompilerInterop: with a variables file, Compile1 (the compiler reads the file); with the variables on the
        /// command line, ClearAllVariables, AddLogicVariable (NAME=II.B, index in hex and bit) or AddMemoryVariable
        /// (NAME=II) for each, then Compile3. Writes the hex code, then each error read through Errors.Count and
        /// ItemByIndex (line, code, category, advanced info, description), one line each.
        /// </summary>
        private static int Plc(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            PLCCompilerInterop plc = new PLCCompilerInterop();
            string hex = "";
            int result = 1;
            if (args.Length == 3 && args[2].IndexOf('=') < 0)
                result = plc.Compile1(args[0], args[2], ref hex);
            else
            {
                plc.ClearAllVariables();
                bool added = true;
                for (int i = 2; i < args.Length && added; i++)
                {
                    string[] variable = args[i].Split('=', '.');
                    added = variable.Length > 2
                        ? plc.AddLogicVariable(variable[0], System.Convert.ToInt32(variable[1], 16), int.Parse(variable[2]))
                        : plc.AddMemoryVariable(variable[0], System.Convert.ToInt32(variable[1], 16));
                }
                if (added)
                    result = plc.Compile3(args[0], ref hex);
            }

            StringBuilder text = new StringBuilder();
            text.AppendLine(hex);
            for (int i = 0; i < plc.Errors.Count; i++)
            {
                PlcError error = plc.Errors.get_ItemByIndex(i);
                text.AppendLine(string.Join("\t", new string[] { error.ErrorLine.ToString(), error.ErrorCode.ToString(),
                    error.ErrorCategory.ToString(), error.ErrorAdvancedInfo, error.ErrorDescription }));
            }
            File.WriteAllText(args[1], text.ToString());
            return result;
        }
    }
}
