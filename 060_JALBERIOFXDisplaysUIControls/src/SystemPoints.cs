/*
 * Collection filled at construction with each system item the given point type makes available, in
 * the order it yields them.
 */
using JALBERIO.Common.Displays.Points;
using System.Collections.ObjectModel;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class SystemPoints : Collection<ISystem>
    {

        public SystemPoints(ISystemPointType pointType)
        {
            foreach(ISystem item in pointType.AvailableSystemItems)
            {
                Items.Add(item);
            }
        }

    }
}
