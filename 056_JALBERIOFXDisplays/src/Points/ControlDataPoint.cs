/*
 * Wraps an application item as a display data point that can be written from the display, tracking
 * whether it is read-only and which authentication level guards it. The constructor and replace
 * both go through _setWritabilitySettings, so the read-only flag and password level follow the
 * referenced item when it is first bound and when it is swapped. Setting ReferencedItem updates
 * the wrapped item and then calls replace, which adjusts writability before the base class handles
 * the swap. InnerSerialize writes the shared attributes and then calls the SerializeEx hook, so
 * subclasses can append their own attributes and nodes.
 */
using System;
using System.Xml;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class ControlDataPoint : DataPoint, IControlApplicationItem, IPlaceHolderDatapoint
    {
        /// <summary>
        /// Wrapper around the referenced application item; Name, ItemKey and ReferencedItem all
        /// read through it.
        /// </summary>
        private IControlApplicationItem _item;          //Referenced item
        private Boolean _readonly;                      //Read-Only indicator
        private ILevel _passwordLevel;                  //Authentication Level
        /// <summary>
        /// Empty until set through PlaceHolderKey; EnumDataPoint writes it as ObjItemKey only when
        /// it is non-empty.
        /// </summary>
        private String _placeHolderKey;

        #region Constructor
        internal ControlDataPoint(ControlDataPoint point) : base(point)
        {
            // The wrapped item must implement ICloneable; the copy gets its own clone of it, while
            // the password level below is the same object as the source's.
            _item = (IControlApplicationItem)((ICloneable)point._item).Clone();
            _readonly = point._readonly;
            _passwordLevel = point._passwordLevel;
            _placeHolderKey = point._placeHolderKey;
        }

        internal ControlDataPoint(String name, IApplicationItem refItem, ILevel pwdLevel, DisplayApplication appl) : base(name, appl)
        {
            _readonly = false;                          //Temporarily initialize
            // Initialization pass: takes the read-only flag from refItem and resets the password
            // level to level 0, which is why pwdLevel is assigned only afterwards and wins.
            _setWritabilitySettings(refItem, false);    //Set the Read-Only and PasswordLevel properties
            _passwordLevel = pwdLevel;
            
            //Initialize referenced item
            _item = new ControlApplicationItem(appl, refItem);
            _placeHolderKey = "";
        }
        #endregion
       
        #region Properties
        public Boolean ReadOnly
        {
            get {return _readonly;}
            set {_readonly = value;}
        }

        public ILevel PasswordLevel
        {
            get {return _passwordLevel;}
            set {_passwordLevel = value;}
        }
        #endregion

        #region ICloneable Members
        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        public override object Clone()
        {
            return new ControlDataPoint(this);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Configuration Serialization
        /// </summary>
        /// <param name="doc">Container node</param>
        /// <param name="dataPointNode">current node</param>
        internal protected override void InnerSerialize(XmlDocument doc, XmlNode dataPointNode)
        {

            XmlUtility.AddAttribute(doc, dataPointNode, "ReadOnly", _readonly);

            //Retrieve Application Key (Unique Reference)
            String appKey = ItemKey;
            XmlUtility.AddAttribute(doc, dataPointNode, "AppItemKey", appKey);

            // _passwordLevel and the referenced item's Type must be non-null here, since their Id
            // and NumericID are read directly.
            XmlUtility.AddAttribute(doc, dataPointNode, "PwdLevelId", _passwordLevel.Id);

            XmlUtility.AddAttribute(doc, dataPointNode, "SNVT", _item.ReferencedItem.Type.NumericID);

            // Hook called last, so subclass attributes and child nodes follow the common ones; the
            // base version writes nothing.
            this.SerializeEx(doc, dataPointNode);
        }

        protected internal virtual void SerializeEx(XmlDocument doc, XmlNode dataPointNode)
        { 
        }
        #endregion

        #region IControlApplicationItem Members
        public IApplicationItem ReferencedItem
        {
            get { return _item.ReferencedItem; }
            set
            {
                _item.ReferencedItem = value;
                // Runs after the new item is stored, so writability is recomputed against it
                // before the base replacement logic.
                this.replace(_item.ReferencedItem);
            }
        }
        #endregion

        #region IManageableItem Members

        public String Name
        {
            get { return _item.Name; }
        }
        #endregion

        #region IApplicationRelatedItem Members

        public String ItemKey
        {
            get { return ((IApplicationRelatedItem)_item).ItemKey;}
        }
        #endregion

        #region protected methods

        internal override void replace(Object item)
        {
            //Setup writability
            IApplicationItem appItem = item as IApplicationItem;
            // Replacing pass: the read-only flag and password level change only if writability
            // flips.
            this._setWritabilitySettings(appItem, true);

            base.replace(item);
        }
        #endregion

        #region private methods
        internal void _setWritabilitySettings(IApplicationItem appItem, Boolean isReplacing)
        {
            // Initialization copies the item's read-only flag and resets the level to level 0. On
            // replace, a writable point bound to a read-only item becomes read-only, and a
            // read-only point bound to a writable item becomes writable, both with the level reset
            // to 0. If writability stays the same, the current flag and password level are kept,
            // so a chosen level survives swapping one writable item for another.
            if (!isReplacing)
            { //Initialize
                this._readonly = appItem.ReadOnly;
                this.m_isWritable = !this._readonly;
                this._passwordLevel = this._appl.Display.AccountsInfo.GetLevel(0);
            }
            else
            { //Replace
                if (this.m_isWritable)
                {   
                    if (appItem.ReadOnly)
                    {
                        this._readonly = appItem.ReadOnly;
                        this.m_isWritable = !this._readonly;
                        this._passwordLevel = this._appl.Display.AccountsInfo.GetLevel(0);
                    }
                }
                else if (!appItem.ReadOnly)
                { 
                    this._readonly = appItem.ReadOnly;
                    this.m_isWritable = !this._readonly;
                    this._passwordLevel = this._appl.Display.AccountsInfo.GetLevel(0);
                }
            }
        }
        #endregion

        #region IPlaceHolderDatapoint members

        public string PlaceHolderKey
        {
            get { return _placeHolderKey; }
            set { _placeHolderKey = value; }
        }
        #endregion

        public override void SetApplication(IDisplayApplication app)
        {
            // Base first, then the wrapped item, which must implement IApplicationDependentItem.
            base.SetApplication(app);
            ((_item as IApplicationDependentItem)).SetApplication(app);
        }
    }
}
