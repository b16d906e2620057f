using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Points
{
    /// <summary>
    /// Interface of the parent numeric data point optimized for storage
    /// </summary>
    public interface ICompilableNumericDataPoint : ICompile
    {

        /// <summary>
        /// Upper bound of the point's value range as written into the compiled output; pairs with
        /// GetMin below.
        /// </summary>
        double GetMax();
        /// <summary>
        /// Lower bound of the point's value range; expected not to exceed GetMax.
        /// </summary>
        double GetMin();

    }
}
