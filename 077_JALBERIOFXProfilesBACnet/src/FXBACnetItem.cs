/*
 * Adapts a network item to the BACnet profile's item interfaces by forwarding name, key, direction
 * and flags to it, and adds a link flag that FXBACnetItemProperty sets on assignment. Type
 * resolution prefers the item's type override over its base type, and DefaultValue turns the
 * item's current value into a default string according to its type.
 */
using System;

using FXIf = JALBERIO.FX.Profiles.BACnet.Interfaces;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    class FXBACnetItem : FXIf.IFXBACnetNetworkItem
    {
        private INetworkItem _netItem;
        private bool _isLinked;

	
        #region Constructor

        internal FXBACnetItem(INetworkItem netItem)
        {
            _netItem = netItem;
        }
        #endregion

        #region Public

        internal bool IsLinked
        {
            get { return _isLinked; }
            set { _isLinked = value; }
        }
	#endregion

        #region IFXBACnetItem
        string FXIf.IFXBACnetItem.Name
        {
            get { return _netItem.CompleteName; }
        }

        string FXIf.IFXBACnetItem.Key
        {
            get { return _netItem.Key; }
        }

        bool FXIf.IFXBACnetItem.IsExplicitLinkable
        {
            get { throw new Exception("The method or operation is not implemented."); }
        }

        bool FXIf.IFXBACnetItem.IsLinked
        {
            get { return _isLinked; }
        }
        #endregion

        #region IFXBACnetNetworkItem

        bool FXIf.IFXBACnetNetworkItem.IsTypeOverride
        {
            get { return (_netItem.TypeOverride != null); }
        }

        IType FXIf.IFXBACnetNetworkItem.BaseType
        {
            get { return _netItem.Type; }
        }

        /// <summary>
        /// The override wins whenever it is non-null; IsTypeOverride reports the same null check.
        /// </summary>
        IType FXIf.IFXBACnetNetworkItem.Type
        {
            get { return (_netItem.TypeOverride != null) ? _netItem.TypeOverride : ((FXIf.IFXBACnetNetworkItem)this).BaseType; }
        }

        eDirection FXIf.IFXBACnetNetworkItem.Direction
        {
            get { return _netItem.Direction; }
        }

        bool FXIf.IFXBACnetNetworkItem.Permanent
        {
            get { return _netItem.IsPermanent; }
        }


        bool FXIf.IFXBACnetNetworkItem.IsField
        {
            get { return _netItem.IsFieldItem; }
        }

        /// <summary>
        /// Chosen by the base type, not the override. For a numeric item the result is the text of
        /// NaN, unless the item is permanent with a valid value, in which case it is that value's
        /// text. For an enum item the result is "255", unless the item is permanent, in which case
        /// it is the enum's numeric value as text. Any other type gives an empty string.
        /// </summary>
        string FXIf.IFXBACnetNetworkItem.DefaultValue
        {
            get
            {
                string nI_defValue = string.Empty;
                if (_netItem.Type is INumericType)
                {
                    nI_defValue = float.NaN.ToString();
                    if (_netItem.IsPermanent && (_netItem.Value.IsInvalid == false))
                    {
                        nI_defValue = _netItem.Value.ToString();
                    }
                }
                else if (_netItem.Type is IEnumType)
                {
                    nI_defValue = ((byte)255).ToString();
                    if (_netItem.IsPermanent)
                    {
                        nI_defValue = ((IEnumValue)_netItem.Value).ToNumeric().ToString();
                    }
                }

                return nI_defValue;
            }
        }
	#endregion
    }
}
