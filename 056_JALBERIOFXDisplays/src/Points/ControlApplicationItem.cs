using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// The control-application item a display point or condition refers to. Its key is the item
    /// key DisplayControlApplication.GetItemFromKey finds it by.
    /// </summary>
    [Serializable]
    public class ControlApplicationItem : IControlApplicationItem, IApplicationDependentItem
    {
        private IApplicationItem _item;
        private DisplayApplication _appl;

        internal ControlApplicationItem(DisplayApplication appl, IApplicationItem refItem)
        {
            _appl = appl;
            _item = refItem;
        }

        public IApplicationItem ReferencedItem
        {
            get { return _item; }
            set { _item = value; }
        }

        public string Name
        {
            get { return _item != null ? _item.Name : String.Empty; }
        }

        public string ItemKey
        {
            get { return _item != null ? _item.Key : String.Empty; }
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = (DisplayApplication)app;
        }

        /// <summary>
        /// The copy refers to the same control-application item.
        /// </summary>
        public object Clone()
        {
            return new ControlApplicationItem(_appl, _item);
        }
    }
}
