/*
 * Fixed holder, set only in the constructor, for an IItem together with its permanent flag and its
 * reference string. The reference is the address that _disableAllFxVMABoxFlowTest writes values to
 * on a device. Item may be null when the type could not be built.
 */
using JALBERIO.Common.Items;


namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    class FxCustomNetworkItem : IFxCustomNetworkItem
    {

        #region Fields

        private IItem _item;
        private bool _isPermanent;
        private string _referance;

        #endregion

        #region Constructors

        public FxCustomNetworkItem(IItem item, bool p, string refer)
        {
            _isPermanent = p;
            _referance = refer;
            _item = item;
        }

        #endregion

        #region Properties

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

        #endregion

    }
}
