/*
 * Captures the link and attribute data of an analog output object at construction: the output key
 * from the caller, the key of the item connected to its disable input, the maximum and minimum
 * outputs as serialized text, and a numeric type built from the units value. Every value is read
 * by a fixed index into the object's attributes or inputs, so the result depends on that layout.
 * The values are then exposed read-only through IFXAOObjectInfo.
 */
using System;

using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;

using eDirection = JALBERIO.Common.Items.eDirection;

namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// Link details of an analog output: its disable input, output limits and unit, read like
    /// those of the analog input.
    /// </summary>
    [Serializable]
    class FXAOObjectInfo : FXObjectInfo, IFXAOObjectInfo
    {
        #region Fields
        /// <summary>
        /// Internal so that FXForceUIMasterLogicItems can use it as ANALOG_OUTPUT_CMD.
        /// </summary>
        internal const int EFFECTIVE_VALUE_OUT_INDX = 0;

        private const int DISABLE_INP_INDX = 3;

        private const int UNITS_ATT_INDX = 2;
        private const int MAX_OUTPUT_ATT_INDX = 5;
        private const int MIN_OUTPUT_ATT_INDX = 6;

        private INumericType _unitType;
        private string _refDisableKey = string.Empty;
        private string _maxOutput = string.Empty;
        private string _minOutput = string.Empty;
        #endregion

        #region Constructor

        internal FXAOObjectInfo(INativeObject obj, string refOutputKey)
            : base(obj)
        {
            // The output key is supplied by the caller; the disable key, by contrast, is looked up
            // from the object's connections.
            _refOutputKey = refOutputKey;
            _refDisableKey = ConnectionParser.GetConnectedNetworkItemKey(obj, DISABLE_INP_INDX, eDirection.Input);
            _maxOutput = ((IAttribute)obj.Attributes[MAX_OUTPUT_ATT_INDX]).Value.Serialize();
            _minOutput = ((IAttribute)obj.Attributes[MIN_OUTPUT_ATT_INDX]).Value.Serialize();
            // The units enum value is turned into a number, its text is built into a type, and the
            // result is cast; a built type that is not an INumericType throws InvalidCastException
            // here.
            _unitType = (INumericType)TypeBuilder.GetInstance().Build((((IEnumValue)((IAttribute)obj.Attributes[UNITS_ATT_INDX]).Value).ToNumeric()).ToString());
        }
        #endregion

        #region Public properties

        string IFXAOObjectInfo.RefDisableKey
        {
            get { return _refDisableKey; }
        }

        string IFXAOObjectInfo.MaxOutput
        {
            get { return _maxOutput; }
        }

        string IFXAOObjectInfo.MinOutput
        {
            get { return _minOutput; }
        }

        INumericType IFXAOObjectInfo.UnitType
        {
            get { return _unitType; }
        }
        #endregion
    }
}
