/*
 * A page of a display application that holds points. It acts as a source of states, as a target of
 * tasks, and as an item that can be switched active or inactive. Besides its ids and name it has a
 * settable entry state and timeout, a read-only page type, and read-only flags for linking to LEDs
 * and buttons and for being virtual.
 */
using System;

using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.Common.Displays.Pages
{
    public interface IPage : IApplicationSource, IApplicationTarget, ICloneable , IActivableItem
    {
        string ID
        {
            get;
        }

        string CompleteID
        {
            get;
        }

        string Name
        {
            set;
            get;
        }

        IState EntryState
        {
            set;
            get;
        }

        ITimeout Timeout
        {
            set;
            get;
        }

        IPageType Type
        {
            get;
        }

        ObservableSet<IPoint> Points
        {
            get;
        }

        bool CanBeLinkedToLed
        {
            get;
        }

        bool CanBeLinkedToButton
        {
            get;
        }

        /// <summary>
        /// Takes a Location and returns a bool for that spot on the page.
        /// </summary>
        bool CanPlacePointAt(Location l);

        int CountActiveInfoPoints
        {
            get;
        }

        int LastUsedRow
        {
            get;
        }

        bool IsVirtual
        {
            get;
        }

        int GetRowIncrement();

        /// <summary>
        /// Takes a candidate point and returns an IPoint, with problems reported in the out
        /// PointAddingErrors; that enum is a Flags enum, so several errors can be set at once.
        /// </summary>
        IPoint CheckAdding( IPoint ip, out PointAddingErrors pointAddingErr );

        /// <summary>
        /// Unlike the parameterless Clone from ICloneable, Copy takes an eCloningMode.
        /// </summary>
        IPage Copy(eCloningMode mode);
    }
}
