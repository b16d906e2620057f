/*
 * Builds a collection holding every preference offered by a preference point type, in the order
 * that type enumerates them.
 */
using System.Collections.ObjectModel;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class PreferencePoints : Collection<IPreference>
    {
        public PreferencePoints(IPreferencePointType pointType)
        {
            foreach (IPreference pref in pointType.AvailablePreferences )
            {
                this.Items.Add(pref);
               
            }
        }
    }
}
