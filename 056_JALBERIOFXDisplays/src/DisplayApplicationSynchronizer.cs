using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.Displays;

namespace JALBERIO.FX.Displays
{
    static class DisplayApplicationSynchronizer
    {
        #region Internal Static Methods

        /// <summary>
        /// This method checks if a link with an infopoint must be removed after a reset. The application is not
        /// used if the snvt has been changed.
        /// </summary>
        /// <param name="item">The referenced item</param>
        /// <param name="snvt">The snvt type</param>
        /// <returns></returns>
        internal static Boolean IsInfoPointToRemove(IApplicationItem item, Int32 snvt)
        {
            // A missing item counts as changed, so a link whose item is gone is always removed.
            if (item == null || item.Type.NumericID != snvt) return true;
            return false;
        }

        /// <summary>
        /// This method checks if a link with an infopoint must be removed after a reset.
        /// </summary>
        /// <param name="source">The source</param>
        /// <param name="snvt">The snvt type</param>
        /// <returns></returns>
        public static Boolean IsLedConditionToRemove(IApplicationSource source, Int32 snvt)
        {
            Boolean result = false;

            // Only enum data points are checked against snvt; any other source is removed only
            // when it is null.
            if (source is IEnumDataPoint)
            {
                IApplicationItem item = (source as IEnumDataPoint).ReferencedItem;
                result = IsInfoPointToRemove(item, snvt);
            }
            else result = source == null;

            return result;
        }

        /// <summary>
        /// This method checks the status of an internal button link.
        /// </summary>
        public static Boolean IsButtonTaskToRemove(IApplicationTarget target)
        {
            Boolean result = false;

            // An enum data point is removed when its item is gone or its type is no longer an enum
            // type; other targets only when null.
            if (target is IEnumDataPoint)
            {
                IApplicationItem item = (target as IEnumDataPoint).ReferencedItem;
                result = (item == null || !(item.Type is IEnumType));
            }
            else
            {
                result = (target == null);
            }

            return result;
        }

        /// <summary>
        /// This method reset the reference to another item
        /// </summary>
        /// <param name="_cntrApp"></param>
        /// <param name="key"></param>
        internal static IApplicationItem GetValidReferenceItem(DisplayControlApplication _cntrApp, String key, String objInputKey, Int32 snvt, out SynchronizationMethods synchronizationMethod)
        {
            IApplicationItem result = _cntrApp.GetItemFromKey(key);
            synchronizationMethod = SynchronizationMethods.None;
            
            // Without an input key the link is judged only by the item found under key: it is
            // removed when that item is missing or its type ID differs from snvt.
            if (String.IsNullOrEmpty(objInputKey))
            {
                if (DisplayApplicationSynchronizer.IsInfoPointToRemove(result, snvt))
                    synchronizationMethod = SynchronizationMethods.Remove;
            }
            else
            {
                // With an input key the item under that key decides; the item found under key is
                // still returned unchanged.
                IApplicationItem targetItem = _cntrApp.GetItemFromKey(objInputKey);
                if (targetItem == null)
                {
                    synchronizationMethod = SynchronizationMethods.Remove;
                }
                else if (targetItem != result)
                {
                    if (targetItem.Type.NumericID != snvt)
                        synchronizationMethod = SynchronizationMethods.Renew;
                    else
                        synchronizationMethod = SynchronizationMethods.RenewAndMantain;
                }
                else if (targetItem.Type.NumericID != snvt)
                {
                    synchronizationMethod = SynchronizationMethods.Renew;
                }
            }

            return result;
        }

        #endregion
    }
}
