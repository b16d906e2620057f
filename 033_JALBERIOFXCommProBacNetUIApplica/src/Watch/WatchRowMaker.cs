/*
 * Picks the watch-grid row type for a BACnet object. Analog inputs, outputs and values get a plain
 * numeric-value row. Binary objects and multi-state values get a row whose value cell is a
 * drop-down of state texts.
 */
using System;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Resources;
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    class WatchRowMaker
    {
        private ResourceManager _rsm;

        public WatchRowMaker(ResourceManager rsm)
        {
            _rsm = rsm;
        }
        /// <summary>
        /// Returns null for any other object type, so callers must check the result before using
        /// it.
        /// </summary>
        public WatchedObjectDataRow BuildRow(ICommProObject obj)
        {
            WatchedObjectDataRow row = null;

            switch (obj.Type())
            {
                case eBACnetObjectTypes.AI:
                case eBACnetObjectTypes.AO:
                case eBACnetObjectTypes.AV:
                    {
                        row = new WatchedObjectDataRow(_rsm, obj);
                    }
                    break;

                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.BV:
                case eBACnetObjectTypes.MSV:
                    {
                        row = new WatchedObjectDataComboRow(_rsm, obj);
                    }
                    break;
            }

            return row;
        }
  }
}
