/*
 * Contract for a watch template manager: read-only flags on selection and template state, a
 * per-device-address check, stream serialization and deserialization of the template, a device
 * refresh, and an operation event.
 */
using System.IO;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    public interface IUIWatchTemplateManager
    {
        event UIOperationHandler PerformOperationEvent;
        bool IsSelectedWatch { get; }
        bool ExistTemplate { get; }
        bool TemplateCanBeSaved { get; }
        bool TemplateCanBeApplied { get; }
        bool IsDeviceAppliedOnTemplate(string devAddr);
        bool IsTemplateModifiable { get; }

        Stream SerializeWatchTemplate();
        void DeserializeWatchTemplate(Stream stream);

        void RefreshDeviceInfo(string devAddr);
    }

}
