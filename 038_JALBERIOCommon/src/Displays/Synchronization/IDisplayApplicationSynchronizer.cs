/*
 * Synchronizes a display application against a control application and returns a display
 * application. It can also report synchronization info for one item key in a display application.
 * The factory interface creates synchronizers.
 */
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Attributes;

namespace JALBERIO.Common.Displays.Synchronization
{
    public interface IDisplayApplicationSynchronizer
    {
        ISynchronizationInfos GetSynchronizationInfos(IDisplayApplication appl, string itemKey);
        IDisplayApplication Syncrhonize(IDisplayApplication appl, IDisplayControlApplication ctrlAppl);
    }

    [Factory]
    public interface IDisplayApplicationSynchronizerFactory
    {
        IDisplayApplicationSynchronizer CreateSynchronizer();
    }
}
