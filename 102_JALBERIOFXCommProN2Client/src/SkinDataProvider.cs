using System;
using System.Threading;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FXCommProN2.Client.WatchedItems;
using JALBERIO.Skin.RefUri;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Gives the skin the items of an explored device profile, found from the skin's N2 references
    /// (region and point number, or the record of a custom point): a read of one asks the device for
    /// its value, a write hands the value to the device, values are in the skin's measure system.
    /// </summary>
    internal class SkinDataProvider : IDataProvider
    {
        private ICommProN2Profile _profile;
        private eMeasureSystem _measureSystem;
        private int _timeout;

        public SkinDataProvider(ICommProN2Profile profile)
        {
            _profile = profile;
        }

        public void SetMeasurementSystem(eMeasureSystem measureSystem)
        {
            _measureSystem = measureSystem;
        }

        public eMeasureSystem UnitsOfMeasure
        {
            get { return _measureSystem; }
            set { _measureSystem = value; }
        }

        public int Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }

        public IItem RetrieveItem(string reference)
        {
            N2RefUri uri = new N2RefUri(reference);
            if (uri.Type == N2RefUri.RequestType.Record)
            {
                IFXCommProN2Profile fxProfile = _profile as IFXCommProN2Profile;
                if (fxProfile == null)
                    return null;
                foreach (ICommProCustomPoint customPoint in fxProfile.CustomPoints)
                {
                    if (Convert.ToUInt16(customPoint.RecordID, 16) == uri.Record)
                        return _skinItem(customPoint.Item);
                }
                return null;
            }
            foreach (ICommProN2Region region in _profile.Regions)
            {
                if ((byte)region.Index != uri.Region)
                    continue;
                foreach (ICommProN2Point point in region.N2Points)
                {
                    if (point.ObjectNumber == uri.Point)
                        return _skinItem(point.Item);
                }
            }
            return null;
        }

        /// <summary>
        /// The point's item as the skin sees it (a struct item, read and written by its fields, as it is).
        /// </summary>
        private IItem _skinItem(INetworkItem item)
        {
            return item.Type is IStructType ? (IItem)item : new SkinItem((WatchedItem)item, this);
        }

        /// <summary>
        /// Reading the value asks the device for it (ItemEvent Read, handed to the window's thread, where
        /// the client queues its requests) and gives the value last read, in the skin's measure system;
        /// writing it hands the value to the device (ItemEvent Write).
        /// </summary>
        private class SkinItem : Item
        {
            private WatchedItem _item;
            private SkinDataProvider _provider;
            private SynchronizationContext _context = SynchronizationContext.Current ?? new SynchronizationContext();

            public SkinItem(WatchedItem item, SkinDataProvider provider)
                : base(item.Type, item.Name)
            {
                _item = item;
                _provider = provider;
            }

            public override IValue Value
            {
                get
                {
                    _context.Post(delegate { _item.Request(SkinAction.Read, null); }, null);
                    IValue value = _item.Value;
                    if (value is INumericValue)
                        ((INumericValue)value).System = _provider._measureSystem;
                    return value;
                }
                set { _item.Request(SkinAction.Write, value); }
            }
        }
    }
}
