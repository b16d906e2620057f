/*
 * Creates profile items and profiles, and converts input device items between their permanent and
 * volatile forms. Creation goes through one private switch that picks the concrete class from the
 * storage type and from whether the item is a network or a device item. Conversion builds the
 * other kind of item with the same name, type, mandatory flag, position, key and canvas location.
 * It then moves every link from the old item to the new one, first for the item itself and then
 * for each sub-item paired by index, leaving the old item without a source or targets.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Application;
using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Profiles
{
    public class ProfileFactory : IProfileFactory
    {
        public IDeviceItem CreateDeviceItem(eStorageType storageType, string name, IType type, eDirection direction)
        {
            return ProfileFactory.pCreateItem(storageType, name, type, direction, false) as IDeviceItem;
        }

        public IDeviceItem ConvertToPermanent(IContainerElement oContainerElement, IDeviceItem oDevNV)
        {
            Check.Assert(!oDevNV.IsPermanent, "The param 'volatileItem' is not volatile.");
            Check.Assert(oDevNV.Direction == eDirection.Input, "The 'volatileItem' is not an input.");

            DeviceCP oDevCP = null;

            if (oDevNV.IsPermanent)
            {
                oDevCP = (DeviceCP)oDevNV;
            }
            else
            {
                oDevCP = new DeviceCP(oDevNV.Name, oDevNV.Type, oDevNV.IsMandatory);
                oDevCP.PositionIndex = (int)oDevNV.PositionIndex;
                oDevCP.Key = oDevNV.Key;
                oDevCP.Offset = 0;

                ICanvasElement oDevCPCanvasElement = (ICanvasElement)oDevCP;
                ICanvasElement oDevNVCanvasElement = (ICanvasElement)oDevNV;
                oDevCPCanvasElement.Location = oDevNVCanvasElement.Location;

                // Links are moved only after the new item has its key and location. The old item
                // is emptied of its source and targets.
                ProfileFactory.pMoveDeviceItemLinks(oContainerElement, oDevNV, oDevCP);

                // Sub-items are paired purely by index, so the new item's Fields must line up with
                // the old item's, field for field.
                if (oDevNV.Fields != null)
                {
                    for (int i = 0; i < oDevNV.Fields.Count; i++)
                    {
                        IDeviceItem oDevNVSubItem = oDevNV.Fields[i] as IDeviceItem;
                        IDeviceItem oDevCPSubItem = oDevCP.Fields[i] as IDeviceItem;
                        ProfileFactory.pMoveDeviceItemLinks(oContainerElement, oDevNVSubItem, oDevCPSubItem);
                    }
                }
            }

            return oDevCP;
        }

        /// <summary>
        /// Mirrors ConvertToPermanent: a permanent input becomes a volatile item created with an
        /// explicit Input direction.
        /// </summary>
        public IDeviceItem ConvertToVolatile(IContainerElement oContainerElement, IDeviceItem oDevCP)
        {
            Check.Assert(oDevCP.IsPermanent, "The param 'permanentItem' is not permanent.");
            Check.Assert(oDevCP.Direction == eDirection.Input, "The 'permanentItem' is not an input.");

            DeviceNV oDevNV = null;

            if (!oDevCP.IsPermanent)
            {
                oDevNV = (DeviceNV)oDevCP;
            }
            else
            {
                oDevNV = new DeviceNV(oDevCP.Name,
                                         eDirection.Input,
                                         oDevCP.Type,
                                         oDevCP.IsMandatory);

                oDevNV.PositionIndex = (int)oDevCP.PositionIndex;
                oDevNV.Key = oDevCP.Key;
                oDevNV.Offset = 0;

                ICanvasElement oDevCPCanvasElement = (ICanvasElement)oDevCP;
                ICanvasElement oDevNVCanvasElement = (ICanvasElement)oDevNV;
                oDevNVCanvasElement.Location = oDevCPCanvasElement.Location;

                ProfileFactory.pMoveDeviceItemLinks(oContainerElement, oDevCP, oDevNV);

                if (oDevCP.Fields != null)
                {
                    for (int i = 0; i < oDevCP.Fields.Count; i++)
                    {
                        IDeviceItem oDevCPSubItem = oDevCP.Fields[i] as IDeviceItem;
                        IDeviceItem oDevNVSubItem = oDevNV.Fields[i] as IDeviceItem;
                        ProfileFactory.pMoveDeviceItemLinks(oContainerElement, oDevCPSubItem, oDevNVSubItem);
                    }
                }
            }

            return oDevNV;
        }

        public INetworkItem CreateNetworkItem(eStorageType storageType, string name, IType type, eDirection direction)
        {
            return ProfileFactory.pCreateItem(storageType, name, type, direction, true) as INetworkItem;
        }

        public INetworkProfile CreateNetworkProfile()
        {
            return new NetworkProfile();
        }

        public IProfile<IDeviceItem> CreateDeviceProfile()
        {
            return new DeviceProfile();
        }

        /// <summary>
        /// The asserts reject an undefined direction and a permanent output. In the switch,
        /// permanent items become NetworkCP or DeviceCP, and volatile ones become NetworkNV or
        /// DeviceNV, depending on isNetwork. For example, Volatile with isNetwork false and an
        /// Output direction yields a DeviceNV. Any other storage value leaves the result null, and
        /// the callers' as casts pass that null on.
        /// </summary>
        private static IApplicationItem pCreateItem(eStorageType storageType, string name, IType type, eDirection direction, bool isNetwork)
        {
            Check.Assert(direction != eDirection.Undefined, "The direction is undefined.");
            Check.Assert((storageType == eStorageType.Permanent && direction == eDirection.Input) || storageType == eStorageType.Volatile, "A permanent item has to be inputs.");

            IApplicationItem oNewItem = null;

            switch (storageType)
            {
                case eStorageType.Permanent:
                    if (isNetwork)
                    {
                        // Permanent items take no direction, since the asserts have already
                        // limited them to inputs.
                        oNewItem = new NetworkCP(name, type);
                    }
                    else
                    {
                        oNewItem = new DeviceCP(name, type, false);
                    }
                    break;

                case eStorageType.Volatile:
                    if (isNetwork)
                    {
                        oNewItem = new NetworkNV(name, type, direction);
                    }
                    else
                    {
                        oNewItem = new DeviceNV(name, direction, type);
                    }
                    break;
            }

            return oNewItem;
        }

        private static void pMoveDeviceItemLinks(IContainerElement oContainerElement, IDeviceItem oOldDeviceItem, IDeviceItem oNewDeviceItem)
        {
            // Incoming link: the new item takes the old item's source, and that source's target
            // list swaps the old item for the new one. Both sides therefore agree before the old
            // item's source is cleared.
            ITarget oOldTarget = oOldDeviceItem as ITarget;
            ITarget oNewTarget = oNewDeviceItem as ITarget;
            oNewTarget.Source = oOldTarget.Source;
            if (oOldTarget.Source != null)
            {
                oOldTarget.Source.Targets.Remove(oOldTarget);
                oOldTarget.Source.Targets.Add(oNewTarget);
            }
            oOldTarget.Source = null;

            // Outgoing links: the new item's targets are emptied, then each of the old item's
            // targets is added to it and pointed back at it. The old list is cleared last.
            ISource oOldSource = oOldDeviceItem as ISource;
            ISource oNewSource = oNewDeviceItem as ISource;
            oNewSource.Targets.Clear();
            foreach (ITarget oTaget in oOldSource.Targets)
            {
                oNewSource.Targets.Add(oTaget);
                oTaget.Source = oNewSource;
            }
            oOldSource.Targets.Clear();

            // Continuations registered in the container are looked up by the old item, and each
            // continuation's master is pointed at the new item as its source. A null result means
            // there is nothing to update.
            IEnumerable<IContinuation> oContinuation = oContainerElement.Continuations.GetContinuations((oOldDeviceItem as ISource));
            if (oContinuation != null)
            {
                foreach (IContinuation oCont in oContinuation)
                {
                    (oCont.Master as ITarget).Source = oNewDeviceItem as ISource;
                }
            }
        }
    }
}
