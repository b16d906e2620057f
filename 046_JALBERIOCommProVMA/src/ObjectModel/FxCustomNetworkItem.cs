/*
 * Read-only pairing of an IItem with its permanence flag and reference string, all fixed in the
 * constructor.
 */
using JALBERIO.Common.Items;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.ObjectModel
{
    class FxCustomNetworkItem : IFxCustomNetworkItem
    {
        private IItem _item;
        private bool _isPermanent;
        private string _referance;

        /// <summary>
        /// Arguments are stored exactly as given; nothing here checks for null.
        /// </summary>
        public FxCustomNetworkItem(IItem item, bool p, string refer)
        {
            this._isPermanent = p;
            this._referance = refer;
            this._item = item;
        }

        public IItem Item
        {
            get { return _item; }
        }

        public bool IsPermanent
        {
            get { return _isPermanent; }
        }

        public string Reference
        {
            get { return _referance; }
        }
    }
}
