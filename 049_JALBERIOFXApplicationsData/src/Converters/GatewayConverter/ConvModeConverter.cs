/*
 * Maps mode numbers 1 to 3 to display text, using the writing wording for inputs and the poll
 * wording otherwise.
 */
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    static class ConvModeConverter
    {
        internal static string ToString(int nMode, bool bInput)
        {
            string strMode = null;
            switch (nMode)
            {
                case 1:
                    strMode = bInput ? "Cov Writing" : "Cos Poll";
                    break;
                case 2:
                    strMode = bInput ? "Slow Writing" : "Slow Poll";
                    break;
                case 3:
                    strMode = bInput ? "Fast Writing" : "Fast Poll";
                    break;
            }

            // Any mode other than 1, 2 or 3 leaves strMode null, which this assertion reports;
            // e.g. mode 2 with bInput false gives "Slow Poll".
            Check.Assert((strMode != null), "ModeConverter.ToString() - Cannot convert Mode \"" + nMode.ToString() + "\"");

            return strMode;
        }
    }
}
