using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Displays.PlugInManager
{
    /// <summary>
    /// The dictionary of a compilation run only for the statistics (memory used, counts): no item
    /// has a controller reference yet, so every reference is empty and the compilers write the
    /// null reference.
    /// </summary>
    public class StatisticCompilingDictionary : ICompilingDictionary
    {
        public string GetDeviceLevelReference(string Key)
        {
            return string.Empty;
        }

        public string GetApplicationReference(string Key)
        {
            return string.Empty;
        }

        public short StructCounter
        {
            get { return 0; }
        }

        public short ArrayCounter
        {
            get { return 0; }
        }
    }
}
