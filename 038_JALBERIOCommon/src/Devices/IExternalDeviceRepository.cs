/*
 * Holds all external device categories and types as read-only lists and looks up either one by its
 * integer ID.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Devices
{
    public interface IExternalDeviceRepository
    {
        IReadOnlyList<IExternalDeviceCategory> ExternalDeviceCategories { get; }
        IReadOnlyList<IExternalDeviceType> ExternalDeviceTypes { get; }

        IExternalDeviceCategory GetExternalDeviceCategory(int id);
        IExternalDeviceType GetExternalDeviceType(int id);
    }
}
