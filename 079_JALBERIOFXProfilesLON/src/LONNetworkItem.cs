/*
 * Models one LON network item: name, documentation, type, value, direction, permanence,
 * applicability, functional block and network index. An item may be linked to an INetworkItem;
 * while linked, Type, Direction and IsPermanent come from that item and their own stored values
 * are ignored, whereas Value prefers a locally set value and only falls back to the linked item.
 */
using System;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Profiles.LON
{
    [Serializable]
    public class LONNetworkItem : ILONNetworkItem, ICloneable
    {
        #region Constants

        public const int INVALID_LON_INDEX = 65535;

        #endregion

        #region Fields

        private INetworkItem _networkItem;

        private string _name = "";
        private string _selfDocumentation = "";
        private IType _type;
        private IValue _value;
        private eDirection _direction = eDirection.Undefined;
        private eLONApplicability _applicability;

        private bool _isPermanent;
        private ILONFunctionalBlock _functionalBlock;
        private bool _isSystemVariable;

        private bool _onTheNetwork;

        /// <summary>
        /// Starts at -1 until a caller assigns an index; the setter accepts any int without a range
        /// check.
        /// </summary>
        private int _LonIndex = -1;

        #endregion

        #region Properties

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public string SelfDocumentation
        {
            get { return _selfDocumentation; }
            set { _selfDocumentation = value; }
        }

        public INetworkItem NetworkItem
        {
            get { return _networkItem; }
            set { _networkItem = value; }
        }

        public IType Type
        {
            get
            {
                // A linked item takes precedence, so a value passed to the Type setter stays
                // hidden until NetworkItem is cleared back to null.
                if (_networkItem != null)
                    return _networkItem.Type;

                return _type;
            }
            set { _type = value; }
        }

        public IValue Value
        {
            get
            {
                // Opposite precedence to Type: a local value overrides the linked one, and with
                // both _value and _networkItem null the result is null.
                if (_value != null)
                    return _value;

                if (_networkItem != null)
                    return _networkItem.Value;

                return null;
            }
            set { _value = value; }
        }

        public eDirection Direction
        {
            get
            {
                if (_networkItem != null)
                    return _networkItem.Direction;

                // Unlinked and never set, this stays eDirection.Undefined from the field
                // initialiser.
                return _direction;
            }
            set { _direction = value; }
        }

        public bool IsPermanent
        {
            get
            {
                if (_networkItem != null)
                    return _networkItem.IsPermanent;
                
                return _isPermanent;
            }
            set { _isPermanent = value; }
        }

        public eLONApplicability Applicability
        {
            get { return _applicability; }
            set { _applicability = value; }
        }

        public ILONFunctionalBlock FunctionalBlock
        {
            get { return _functionalBlock; }
            set { _functionalBlock = value; }
        }

        public bool IsSystemVariable
        {
            get { return _isSystemVariable; }
            set { _isSystemVariable = value; }
        }

        public bool OnTheNetwork
        {
            get { return _onTheNetwork; }
            set { _onTheNetwork = value; }
        }

        public int LONIndex
        {
            get { return _LonIndex; }
            set { _LonIndex = value; }
        }

        #endregion

        #region ICloneable Members

        public object Clone()
        {
            // Copies through CloningUtility; whether the linked NetworkItem and FunctionalBlock
            // end up shared or duplicated is decided by that utility.
            return CloningUtility.Clone<LONNetworkItem>(this);
        }

        #endregion
        
        #region Base Class Overrides

        public override string ToString()
        {
            return _name;
        }

        #endregion
    }
}
