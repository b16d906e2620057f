using JALBERIO.Common.Network.LON;
using JALBERIO.FX.UI.LON.Control;

namespace JALBERIO.FX.UI.LON
{
    /// <summary>
    /// Tab page "Points": the grid of the profile's points, of the kind of the profile's map
    /// (fast map or fixed map). The controller fills the grid.
    /// </summary>
    public class TabPagePoints : TabPageExt
    {
        private DataGridViewPoint _grdNetworkItem;

        public TabPagePoints(eLONProfileType profileType)
        {
            if (profileType == eLONProfileType.FixedMap)
                _grdNetworkItem = new DataGridViewPointFixedMap();
            else
                _grdNetworkItem = new DataGridViewPointFastMap();
            _grdNetworkItem.Name = "grdNetworkItem";
            Text = "Points";
            Controls.Add(_grdNetworkItem);
        }

        public DataGridViewPoint GetNetworkItemGrid()
        {
            return _grdNetworkItem;
        }

        public override void Load()
        {
            _grdNetworkItem.LONPlugInFormController = LONPlugInFormController;
        }
    }
}
