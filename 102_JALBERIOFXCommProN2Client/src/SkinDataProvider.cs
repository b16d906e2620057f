using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.UoM;
using JALBERIO.Skin.RefUri;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Gives the skin the items of an explored device profile, found from the skin's N2 references
    /// (region and point number, or the record of a custom point).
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
                        return customPoint.Item;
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
                        return point.Item;
                }
            }
            return null;
        }
    }
}
