/*
 * Captures, for one analog-input native object, the values the BACnet profile needs: the key of
 * the item connected to its first input, the key of the item on its unreliable output, the two
 * reliability limits as serialized strings, and a numeric type built from its units enum. Every
 * value is read once in the constructor and afterwards only exposed through IFXAIObjectInfo.
 */
using System;

using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    class FXAIObjectInfo : FXObjectInfo, IFXAIObjectInfo
    {
        #region Fields
        /// <summary>
        /// These indexes are fixed positions in the native object's connection and attribute lists;
        /// if those lists are reordered, the constructor reads the wrong entries.
        /// </summary>
        private const int REMOTE_VALUE_INP_INDX = 0;
        internal const int EFFECTIVE_VALUE_OUT_INDX = 0;

        private const int UNRELIABLE_OUT_INDX           = 3;
        private const int UNITS_ATT_INDX                = 2;
        private const int REL_HIGH_LIMIT_ATT_INDX       = 5;
        private const int REL_LOW_LIMIT_ATT_INDX        = 6;


        private INumericType _unitType;
        private string _refUnreliableKey = string.Empty;
        private string _reliabilityHighLimit = string.Empty;
        private string _reliabilityLowLimit = string.Empty;
        #endregion


        #region Constructor

        internal FXAIObjectInfo(INativeObject obj, string refOutputKey)
            : base(obj)
        {
            // The output key comes from the caller, not from the object's connections.
            _refOutputKey = refOutputKey;
            _refInputKey = ConnectionParser.GetConnectedNetworkItemKey(obj, REMOTE_VALUE_INP_INDX, eDirection.Input);
            _refUnreliableKey = ConnectionParser.GetConnectedNetworkItemKey(obj, UNRELIABLE_OUT_INDX, eDirection.Output);
            _reliabilityHighLimit = ((IAttribute)obj.Attributes[REL_HIGH_LIMIT_ATT_INDX]).Value.Serialize();
            _reliabilityLowLimit = ((IAttribute)obj.Attributes[REL_LOW_LIMIT_ATT_INDX]).Value.Serialize();
            // The units attribute is an enum. Its numeric value, as a string, is the key passed to
            // TypeBuilder, and the result must be an INumericType or the cast throws.
            _unitType = (INumericType)TypeBuilder.GetInstance().Build((((IEnumValue)((IAttribute)obj.Attributes[UNITS_ATT_INDX]).Value).ToNumeric()).ToString());
        }
        #endregion

        #region Public properties

        string IFXAIObjectInfo.RefUnreliableKey
        {
            get { return _refUnreliableKey; }
        }

        string IFXAIObjectInfo.ReliabilityHighLimit
        {
            get { return _reliabilityHighLimit; }
        }

        string IFXAIObjectInfo.ReliabilityLowLimit
        {
            get { return _reliabilityLowLimit; }
        }

        INumericType IFXAIObjectInfo.UnitType
        {
            get { return _unitType; }
        }
        #endregion
    }
}
