/*
 * Base for BACnet properties that can be associated with an FX item or event. Assigning an item
 * through the interface also marks that item as linked, and the property counts as associated
 * whenever it holds an item. Subclasses set the explicit and mandatory link flags, which
 * PresentationValue and the associable interface read.
 */
using System;

using BACCore = JALBERIO.BACnet.Core;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    public abstract class FXBACnetItemProperty : FXBACnetProperty, Interfaces.IFXBACnetItemProperty
    {
        #region Private members

        internal const string UNDEFINED_VALUE = "-1";

        private Interfaces.IFXBACnetItem _itm;
        protected bool _isExplicitLink = false;
        protected bool _isMandatoryLink = false;

        #region IFXBACnetItemProperty

        Interfaces.IFXBACnetItem Interfaces.IFXBACnetItemProperty.Item
        {
            get { return _itm; }
            set
            {
                _itm = value;

                // Assigning null only clears the held item and changes no link flag. An item that
                // is not an event must be an FXBACnetItem or a subclass of it, or the cast throws.
                if (value != null)
                {
                    if (_itm is Interfaces.IFXBACnetEvent)
                    {
                        ((FXBACnetEvent)_itm).IsLinked = true;
                    }
                    else
                    {
                        ((FXBACnetItem)_itm).IsLinked = true;
                    }
                }
            }
        }
        #endregion
        #region IBACnetAssociableProperty

        bool Interfaces.IFXBACnetAssociableProperty.IsMandatoryLink
        {
            get { return _isMandatoryLink; }
        }

        bool Interfaces.IFXBACnetAssociableProperty.IsExplicitLink
        {
            get { return _isExplicitLink; }
        }

        bool Interfaces.IFXBACnetAssociableProperty.IsAssociated
        {
            get { return (_itm == null) ? false : true; }
        }
        #endregion
	#endregion

        #region Constructor

        public FXBACnetItemProperty(BACCore.BACnetProperty bacnetProp) : base(bacnetProp) { }
        #endregion

        /// <summary>
        /// An explicitly linked property shows the linked item's name. Otherwise the value is read
        /// as a flag: "1" gives "Enabled", and anything else, including the undefined "-1", gives
        /// "Disabled".
        /// </summary>
        internal override string PresentationValue()
        {

					if ( _isExplicitLink )
						{
						return _itm.Name;
						}
            else 
            	{
            	string	result = "Disabled";
						if ( Value.Value == "1" ) 
							{
							result = "Enabled";
							}
						return result;
						}
        }
    }
}
