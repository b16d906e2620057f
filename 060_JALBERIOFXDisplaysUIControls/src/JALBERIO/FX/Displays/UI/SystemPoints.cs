/*
 * Lists the system items of a system point type that are not yet in use, as a snapshot taken at
 * construction.
 */
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI 
{
    public class SystemPoints : System.Collections.ObjectModel.Collection<JALBERIO.Common.Displays.Points.ISystem>
    {
        public SystemPoints(ISystemPointType pointType) : base()
        {
            foreach (var item in pointType.AvailableSystemItems)
            {
                if(!item.InUse)
                    Items.Add(item);
            }
        }
    }
}
