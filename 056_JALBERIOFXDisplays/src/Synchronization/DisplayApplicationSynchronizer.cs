/*
 * Rebuilds a display application against its control application and decides, for each kind of
 * display element, whether references to control items must be removed or renewed. Syncrhonize
 * first rebuilds trends and schedulers through DisplayApplicationBuilder. It then regenerates the
 * logic events and copies user-edited settings from the old application onto events with matching
 * keys. The static helpers compare a referenced item's numeric type ID with an expected value to
 * flag info points, LED conditions and button tasks. The factory creates synchronizers, since the
 * constructor is internal.
 */
namespace JALBERIO.FX.Displays.Synchronization
{
    #region USING DIRECTIVES

    using System;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Buttons;
    using JALBERIO.Common.Displays.Events;
    using JALBERIO.Common.Displays.Leds;
    using JALBERIO.Common.Displays.Points;
    using JALBERIO.Common.Displays.Synchronization;
    using JALBERIO.Common.Displays.Templates ;
    using JALBERIO.Common.Items;
    using JALBERIO.FX.Displays.Buttons;
    using JALBERIO.FX.Displays.Events;
    using JALBERIO.FX.Displays.Folders;
    using JALBERIO.FX.Displays.Leds;

    using JALBERIO.FX.Displays.Points;
    using JALBERIO.FX.Displays.Pages;
    using JALBERIO.FX.Profiles.Displays;
    using JALBERIO.Utilities.Collections.Generics;
    using JALBERIO.Common.UoM;
    using JALBERIO.Common.Types;
    using JALBERIO.Common.Displays.Pages;
    using JALBERIO.Common.Displays.Folders;

    #endregion

    public class DisplayApplicationSynchronizer : IDisplayApplicationSynchronizer
    {
        internal DisplayApplicationSynchronizer()
        {
        }

        #region IDisplayApplicationSynchronizer

        public ISynchronizationInfos GetSynchronizationInfos(IDisplayApplication appl, string itemKey)
        {
            // Only wraps the arguments; the affected points are searched lazily when
            // GetPointsInfos is called.
            return new SynchronizationInfos(appl, itemKey);

        }

        public IDisplayApplication Syncrhonize(IDisplayApplication appl, JALBERIO.Common.Application.Display.IDisplayControlApplication ctrlAppl)
        {
            DisplayApplicationBuilder builder = new DisplayApplicationBuilder();
            // Only trends and schedulers are requested from the builder; events are rebuilt
            // separately in pSynchronizeEvents so their old texts can be kept.
            eDisplayParts parts = eDisplayParts.None;
            parts |= eDisplayParts.Trends;
            parts |= eDisplayParts.Schedulers;
            IDisplayApplication synchronizedAppl = builder.Build(appl, ctrlAppl, parts);
            synchronizedAppl = pSynchronizeEvents(synchronizedAppl, appl, ctrlAppl);
            return synchronizedAppl;
        }

        /// <summary>
        /// This method is used to update the application logic events maintaining old text information.
        /// </summary>
        private IDisplayApplication pSynchronizeEvents(IDisplayApplication synchronizedAppl, IDisplayApplication appl, JALBERIO.Common.Application.Display.IDisplayControlApplication ctrlAppl)
        {
            EventsBuilder eventsBuilder = new JALBERIO.FX.Displays.Events.EventsBuilder(synchronizedAppl, ctrlAppl);
            eventsBuilder.BuildEvents();
            // Event notifications stay frozen while texts are copied and the system folder is
            // changed, and are released only at the end of this method.
            synchronizedAppl.ApplicationLogicEvents.FreezeEvents();
            foreach (IApplicationLogicEvent newAppEvent in synchronizedAppl.ApplicationLogicEvents)
            {
                // Old and new events are paired by the EventKey of their related event; a new
                // event with no match keeps the values the builder gave it.
                ApplicationLogicEvent oldAppEvent = (ApplicationLogicEvent)appl.ApplicationLogicEvents.Find(delegate(IApplicationLogicEvent newEv) { return newEv.RelatedEvent.EventKey.Equals(newAppEvent.RelatedEvent.EventKey); });
                if (oldAppEvent != null)
                {
                    newAppEvent.PasswordLevel = oldAppEvent.PasswordLevel;
                    newAppEvent.Priority = oldAppEvent.Priority;
                    newAppEvent.VisualizationModality = oldAppEvent.VisualizationModality;
                    newAppEvent.Text = oldAppEvent.Text;
                    foreach (IUserText status in newAppEvent.Statuses)
                    {
                        ApplicationEventStatus newAppEvState = status as ApplicationEventStatus;
                        // Statuses are paired by Id, so only status texts whose Id still exists in
                        // the rebuilt event are carried over.
                        ApplicationEventStatus oldAppEvState = (ApplicationEventStatus)oldAppEvent.Statuses.Find(delegate(IUserText oldEvState) { return (oldEvState as ApplicationEventStatus).Id == newAppEvState.Id; });
                        if (oldAppEvState != null)
                        {
                            newAppEvState.Text = oldAppEvState.Text;
                        }

                    }

                }
            }

            //Add or remove the System folder events.
            FolderBuilder folderBuilder = new FolderBuilder(synchronizedAppl);
            // The EventAlerts system folder exists only while there is at least one logic event:
            // zero events removes it, and any count above zero creates one and adds it to Folders.
            if (synchronizedAppl.ApplicationLogicEvents.Count == 0)
            {
                folderBuilder.RemoveSystemFolder(FolderTypeEnum.EventAlerts);
            }
            else //add folder 
            {
                IFolder folder = folderBuilder.CreateSystemFolder(FolderTypeEnum.EventAlerts);
                synchronizedAppl.Folders.Add(folder);
            }

            synchronizedAppl.ApplicationLogicEvents.UnFreezeEvents();
            return synchronizedAppl;
            
        }

        internal static bool IsInfoPointToRemove(IApplicationItem item, int snvt)
        {
            // Example: with snvt 12, an item of type 12 is kept, while an item of type 8 or a
            // missing item is marked for removal.
            bool removePoint = (item == null) || (item.Type.NumericID != snvt);
            return removePoint;
        }

        internal static bool IsLedConditionToRemove(IApplicationSource source, int snvt)
        {
            bool conditionToDelete = false;
            // Only enum data point sources are checked against the item type; any other non-null
            // source is kept.
            if (source is IEnumDataPoint)
            {
                IApplicationItem item = (source as IEnumDataPoint).ReferencedItem;
                conditionToDelete =IsInfoPointToRemove(item, snvt);
            }
            else
            {
                conditionToDelete = (source == null);
            }
            return conditionToDelete;
        }

        public static bool IsButtonTaskToRemove(IApplicationTarget target)
        {
            bool removeTask = false;
            // An enum target is removed when its referenced item is gone or is no longer an enum
            // type; other targets are removed only when null.
            if (target is IEnumDataPoint)
            {
                IApplicationItem item = (target as IEnumDataPoint).ReferencedItem;
                removeTask = (item == null) ||
                    (!(item.Type is IEnumType));
            }
            else
            {
                removeTask = (target == null);
            }
            return removeTask ;
        }

        internal static IApplicationItem GetValidReferenceItem(DisplayControlApplication _cntrApp, string key, string objInputKey, int snvt, out SynchronizationMethods synchronizationMethod)
        {
            // The item is returned whatever method is chosen, so it may be null; callers act on
            // synchronizationMethod.
            IApplicationItem item = _cntrApp.GetItemFromKey(key);
            synchronizationMethod = SynchronizationMethods.None;
            if (string.IsNullOrEmpty(objInputKey)) //is an information point
            {
                if (IsInfoPointToRemove(item, snvt))
                {
                    synchronizationMethod= SynchronizationMethods.Remove;
                }
                
            }
            else
            {
                // With an input key: a missing input gives Remove; an input item different from
                // the keyed item gives Renew when its type ID differs from snvt and
                // RenewAndMantain when it equals it; the same item gives Renew on a type mismatch
                // and None otherwise.
                IApplicationItem inputObj = _cntrApp.GetItemFromKey(objInputKey);
                if (inputObj == null)
                {
                    synchronizationMethod = SynchronizationMethods.Remove;
                }
                else
                {
                    if (inputObj != item)
                    {
                        if (inputObj.Type.NumericID != snvt)
                        {
                            synchronizationMethod = SynchronizationMethods.Renew; //the new enum value is associated with other item
                        }
                        else
                        {
                            synchronizationMethod = SynchronizationMethods.RenewAndMantain;
                        }
                    }
                    else
                    {
                        if (inputObj.Type.NumericID != snvt)
                        {
                            synchronizationMethod = SynchronizationMethods.Renew;
                        }
                    }
                   
                   
                }
               
            }
            return item;
        }


        #endregion IDisplayApplicationSynchronizer
    }
}

namespace JALBERIO.FX.Displays.Synchronization
{
    using JALBERIO.Common.Displays.Synchronization;

    public class DisplayApplicationSynchronizerFactory : IDisplayApplicationSynchronizerFactory
    {
        #region IDisplayApplicationSynchronizerFactory Members

        public IDisplayApplicationSynchronizer CreateSynchronizer()
        {
            // Creates a new synchronizer on each call; no instance is shared.
            return new DisplayApplicationSynchronizer();
        }

        #endregion
    }
   
}
