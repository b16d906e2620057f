/*
 * Declares one hook through which an item receives its display application.
 */
using JALBERIO.FX.Displays.Interfaces;

namespace JALBERIO.FX.Displays
{
    interface IApplicationDependentItem
    {
        void SetApplication(IDisplayApplication app);
    }
}
