using System;
using System.Collections.Generic;

using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.Buttons
{
    /// <summary>
    /// Orders application buttons by their ObjectValue. Both arguments must be ApplicationButton
    /// instances; otherwise the cast throws.
    /// </summary>
    internal class ButtonsComparer : IComparer<IApplicationButton>
    {
        /// <summary>
        /// Compares the specified iApplication buttons.
        /// </summary>
        /// <param name="x">The iApplicationButton.</param>
        /// <param name="y">The iApplicationButton.</param>
        /// <returns></returns>
        public int Compare(IApplicationButton x, IApplicationButton y)
        {

            // A null x throws here, because the property is read before any comparison.
            return (((ApplicationButton)x).ObjectValue).CompareTo(((ApplicationButton)y).ObjectValue);
        }
    }
}
