using System;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;
using JALBERIO.FX.Displays.Interfaces.Buttons;
using JALBERIO.FX.Displays.Interfaces.Points;

namespace JALBERIO.FX.Displays.Interfaces.Pages
{
    /// <summary>
    /// Represents a page that can be showed in a particular folder.\n
    /// It has an entry state that corresponds to an IState of a particular IApplicationSource.\n
    /// A specific timeout is associated to this page.
    /// </summary>
    public interface IPage : ICloneable, IApplicationSource, IApplicationTarget, IActivableItem
    {
        /// <summary>
        /// CompleteID identifies the page across folders; ID only within its own folder.
        /// </summary>
        string ID { get; }

        string CompleteID { get; }

        string Name { get; set; }

        /// <summary>
        /// EntryState and Timeout should come from the device's supported states and timeouts.
        /// </summary>
        IState EntryState { get; set; }

        ITimeout Timeout { get; set; }

        IPageType Type { get; }

        GenericSet<IPoint> Points { get; }

        bool CanBeLinkedToLed { get; }

        bool CanBeLinkedToButton { get; }

        /// <summary>
        /// Checks a location against the page bounds and points already placed.
        /// </summary>
        bool CanPlacePointAt(Location l);

        int CountActiveInfoPoints { get; }

        int LastUsedRow { get; }

        bool IsVirtual { get;}

        int GetRowIncrement();

        /// <summary>
        /// Reports problems as PointAddingErrors flags through the out parameter; NoErrors means
        /// the point may be added.
        /// </summary>
        IPoint CheckAdding(IPoint ip, out PointAddingErrors pointAddingErr);

        /// <summary>
        /// The cloning mode decides how deep the copy goes.
        /// </summary>
        IPage Copy(CloningMode mode);
    }
}
