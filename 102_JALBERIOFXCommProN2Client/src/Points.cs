using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FXCommProN2.Client.Procedures;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Client.WatchedItems;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// A point bound to one device address, region and object number, or for the network-item form
    /// to no region or object number, that turns read, write, override and release into worker
    /// requests and relays its item's events to the skin.
    /// </summary>
    internal class CommProN2Point : GenericN2Point
    {
        protected IN2Point _n2Point;

        /// <summary>
        /// constructeur CommProN2Point
        /// </summary>
        /// <param name="N2Point"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="DeviceAddress"></param>
        /// <param name="valueProvider"></param>
        public CommProN2Point(IN2Point N2Point, byte RegionIndex, string DeviceAddress, ICommProN2ValueProvider valueProvider)
        {
            // The first constructor uses the default timeout of 1 and 3 retries; the other two
            // take both values from the caller and skip the enumeration fallback below.
            _n2Point = N2Point;
            _deviceAddress = DeviceAddress;
            _regionIndex = RegionIndex.ToString();

            // Duplique l'objet contenu dans le IN2Point afin de pouvoir gérer son état
            WatchedItem newItem = new WatchedItem(_n2Point.Item);
            _item = newItem;

            // testing TypeOverride to get type
            if (_item.TypeOverride == null)
            {
                _type = _item.Type;
            }
            else
            {
                _type = _item.TypeOverride;
            }

            // The start value is resolved in three steps: the item's own value, then the invalid
            // marker for the type, then a created default, so _value is never left null for later
            // reads.
            _value = _item.Value;
            if (_value == null)
            {
                _value = Converter.GetInvalid(_type);
            }
            // add extra test for enumeration
            if (_value == null)
            {
                // This test uses the declared type, but the value is created from _type, which may
                // be the override.
                if (_item.Type is IEnumType)
                {
                    if (_item.TypeOverride != null)
                    {
                        IEnumType enumType = _item.TypeOverride as IEnumType;
                        int lastIndex = enumType.States.Count;
                        int enumValue = -1; // the last element value
                        enumValue = enumType.States[lastIndex - 1].Value; // the last element of the enumeration
                        _value = _type.CreateValue(enumValue); // creating a valid Enum IValue
                    }
                    else
                    {
                        IEnumType enumType = _item.Type as IEnumType;
                        int lastIndex = enumType.States.Count;
                        int enumValue = -1; // the last element value
                        enumValue = enumType.States[lastIndex - 1].Value; // the last element of the enumeration
                        _value = _type.CreateValue(enumValue); // creating a valid Enum IValue
                    }
                }
                else
                {
                    // creating a valid numeric IValue
                    _value = _type.CreateValue(0);
                }
            }

            // register to events raised from application
            newItem.ItemEvent += _watchedItem_ItemEvent;
            newItem.ItemException += _watchedItem_ItemException;

            _objectNumber = _n2Point.ObjectNumber.ToString();
            _shortName = _n2Point.ShortName;
            _longName = _n2Point.LongName;
            _valueProvider = valueProvider;

            // initialize default dynamic parameters
            _timeout = 1;
            _retries = 3;
            _direction = _n2Point.Item.Direction;
            _isOverridden = false;
            _disposed = false;
            // UoM
            if (_n2Point.Item.Type is INumericType)
            {
                _uomLabel =
                    ((INumericType) _n2Point.Item.Type).UnitsOfMeasures[eMeasureSystem.US].Unit.Label;
            }
            //permanence
            if (_n2Point.Item.IsPermanent)
            {
                _permanence = ePermanence.Permanent;
            }
            else
            {
                _permanence = ePermanence.Volatile;
            }
        }

        /// <summary>
        /// Create new N2 Point with customized timeout and number of retries.
        /// </summary>
        /// <param name="N2Point"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="DeviceAddress"></param>
        /// <param name="valueProvider"></param>
        /// <param name="Timeout"></param>
        /// <param name="NumberOfRetries"></param>
        public CommProN2Point(IN2Point N2Point, byte RegionIndex, string DeviceAddress, ICommProN2ValueProvider valueProvider, int Timeout, int NumberOfRetries)
        {
            _n2Point = N2Point;
            _deviceAddress = DeviceAddress;
            _regionIndex = RegionIndex.ToString();

            // Duplique l'objet contenu dans le IN2Point afin de pouvoir gérer son état
            WatchedItem newItem = new WatchedItem(_n2Point.Item);

            // register to events raised from application
            newItem.ItemEvent += _watchedItem_ItemEvent;
            newItem.ItemException += _watchedItem_ItemException;

            _item = newItem;

            // testing TypeOverride to get type
            if (_item.TypeOverride == null)
            {
                _type = _item.Type;
            }
            else
            {
                _type = _item.TypeOverride;
            }

            _value = _item.Value;
            if (_value == null)
            {
                _value = Converter.GetInvalid(_type);
            }
            // There is no enumeration fallback here, so an enum point with no value and no invalid
            // marker is created from 0.
            if (_value == null)
            {
                _value = _type.CreateValue(0);
            }
            
            _objectNumber = _n2Point.ObjectNumber.ToString();
            _shortName = _n2Point.ShortName;
            _longName = _n2Point.LongName;
            _valueProvider = valueProvider;

            // initialize dynamic parameters
            _timeout = Timeout;
            _retries = NumberOfRetries;
            _direction = _n2Point.Item.Direction;
            _isOverridden = false;
            _disposed = false;
            // UoM
            if (_n2Point.Item.Type is INumericType)
            {
                _uomLabel = ((INumericType) _n2Point.Item.Type).UnitsOfMeasures[eMeasureSystem.US].Unit.Label; 
            }
            //permanence
            if (_n2Point.Item.IsPermanent)
            {
                _permanence = ePermanence.Permanent;
            }
            else
            {
                _permanence = ePermanence.Volatile;
            }
        }

        /// <summary>
        /// Create new N2 point with customized timeout, number of retries and polling rate.
        /// </summary>
        /// <param name="N2Point"></param>
        /// <param name="RegionIndex"></param>
        /// <param name="DeviceAddress"></param>
        /// <param name="valueProvider"></param>
        /// <param name="Timeout"></param>
        /// <param name="NumberOfRetries"></param>
        /// <param name="PollingRate"></param>
        public CommProN2Point(IN2Point N2Point, byte RegionIndex, string DeviceAddress, ICommProN2ValueProvider valueProvider, int Timeout, int NumberOfRetries, double PollingRate)
            : base(PollingRate)
        {
            _n2Point = N2Point;
            _deviceAddress = DeviceAddress;
            _regionIndex = RegionIndex.ToString();

            // Duplique l'objet contenu dans le IN2Point afin de pouvoir gérer son état
            WatchedItem newItem = new WatchedItem(_n2Point.Item);

            // register to events raised from application
            newItem.ItemEvent += _watchedItem_ItemEvent;
            newItem.ItemException += _watchedItem_ItemException;

            _item = newItem;

            // testing TypeOverride to get type
            if (_item.TypeOverride == null)
            {
                _type = _item.Type;
            }
            else
            {
                _type = _item.TypeOverride;
            }

            _value = _item.Value;
            if (_value == null)
            {
                _value = Converter.GetInvalid(_type);
            }
            if (_value == null)
            {
                _value = _type.CreateValue(0);
            }
            
            _objectNumber = _n2Point.ObjectNumber.ToString();
            _shortName = _n2Point.ShortName;
            _longName = _n2Point.LongName;
            _valueProvider = valueProvider;

            // initialize dynamic parameters
            _timeout = Timeout;
            _retries = NumberOfRetries;
            _direction = _n2Point.Item.Direction;
            _isOverridden = false;
            _disposed = false;
            // UoM
            if (_n2Point.Item.Type is INumericType)
            {
                _uomLabel = ((INumericType) _n2Point.Item.Type).UnitsOfMeasures[eMeasureSystem.US].Unit.Label;
            }
            //permanence
            if (_n2Point.Item.IsPermanent)
            {
                _permanence = ePermanence.Permanent;
            }
            else
            {
                _permanence = ePermanence.Volatile;
            }
        }

        /// <summary>
        /// Create a point directly from a network item, without region nor object number.
        /// </summary>
        /// <param name="netItem"></param>
        /// <param name="DeviceAddress"></param>
        /// <param name="valueProvider"></param>
        public CommProN2Point(INetworkItem netItem, string DeviceAddress, ICommProN2ValueProvider valueProvider)
        {
            _n2Point = null;
            _regionIndex = null;
            _objectNumber = null;

            // initialize default dynamic parameters
            _timeout = 1;
            _retries = 3;

            _deviceAddress = DeviceAddress;
            _shortName = netItem.Name;
            _longName = netItem.Name;
            _valueProvider = valueProvider;

            WatchedItem newItem = new WatchedItem(netItem);

            // register to events raised from application
            newItem.ItemEvent += _watchedItem_ItemEvent;
            newItem.ItemException += _watchedItem_ItemException;

            _item = newItem;

            // testing TypeOverride to get type
            if (_item.TypeOverride == null)
            {
                _type = _item.Type;
            }
            else
            {
                _type = _item.TypeOverride;
            }

            // The start value comes from the raw network item rather than the wrapped copy.
            _value = netItem.Value;
            if (_value == null)
            {
                _value = Converter.GetInvalid(_type);
            }
            if (_value == null)
            {
                _value = _type.CreateValue(0);
            }

            // No unit label is looked up on this path, even for numeric types.
            _uomLabel = "";
            _direction = netItem.Direction;
            //permanence
            if (netItem.IsPermanent)
            {
                _permanence = ePermanence.Permanent;
            }
            else
            {
                _permanence = ePermanence.Volatile;
            }
            _isOverridden = false;
            _disposed = false;
        }

        /// <summary>
        /// Attache les fonctionnalités selon la permanence du point
        /// </summary>
        internal virtual void DecoratePoint()
        {
            _proceduresList = new List<IProcedure>();
            _supportedOperations = new List<eKeyPointOperation>();

            AddReadPointFunctionality();
            // Needs _n2Point to be set; points built from a bare network item throw here.
            if (_n2Point.Item.IsPermanent)
            {
                AddWritePointFunctionality();
                return;
            }
            AddOverridePointFunctionality();
            AddReleasePointFunctionality();
        }

        /// <summary>
        /// Decorate N2 Point to be read and written via Gateway
        /// </summary>
        internal virtual void DecorateGatewayPoint()
        {
            DecoratePoint();

            _timeout *= 5;
        }

        /// <summary>
        /// Relays item events to the skin with this point as the source, keeping the value when the
        /// event carries one.
        /// </summary>
        private void _watchedItem_ItemEvent(object sender, WatchedItemActionEventArgs args)
        {
            if (_skinEvent != null)
            {
                if (args is WatchedItemActionAndValueEventArgs)
                {
                    IValue value = (args as WatchedItemActionAndValueEventArgs).Value;
                    _skinEvent(this, new SkinActionWithValueEventArgs(args.Action, this, value));
                    return;
                }
                _skinEvent(this, new SkinActionEventArgs(args.Action, this));
            }
        }

        /// <summary>
        /// Exceptions reach the skin as a plain action event carrying the item's current action.
        /// </summary>
        private void _watchedItem_ItemException(object sender, WatchedItemExceptionArgs args)
        {
            if (_skinExceptionEvent != null)
            {
                _skinExceptionEvent(this, new SkinActionEventArgs(args.WatchedItem.Action, this));
            }
        }
    }

    /// <summary>
    /// A point found by record ID instead of region and object number; it always supports read and
    /// write, whatever its permanence.
    /// </summary>
    internal class CommProCustomPoint : CommProN2Point, ICommProCustomPoint
    {
        protected ICustomPoint _customPoint;
        protected string _recordID;

        /// <summary>
        /// constructeur CommProCustomPoint
        /// </summary>
        /// <param name="CustomPoint"></param>
        /// <param name="DeviceAddress"></param>
        /// <param name="valueProvider"></param>
        public CommProCustomPoint(ICustomPoint CustomPoint, string DeviceAddress, ICommProN2ValueProvider valueProvider)
            : base(CustomPoint.Item, DeviceAddress, valueProvider)
        {
            _customPoint = CustomPoint;
            _recordID = _customPoint.RecordID;
        }

        /// <summary>
        /// Attache les fonctionnalités de Lecture d'un point et de de requête d'un point
        /// </summary>
        internal override void DecoratePoint()
        {
            _proceduresList = new List<IProcedure>();
            _supportedOperations = new List<eKeyPointOperation>();

            AddReadPointFunctionality();
            AddWritePointFunctionality();
        }

        /// <summary>
        /// Decorate Custom Point to be read and written via Gateway
        /// </summary>
        internal override void DecorateGatewayPoint()
        {
            DecoratePoint();

            _timeout *= 5;
        }

        /// <summary>
        /// Returns the RecordID of the CustomPoint
        /// </summary>
        public String RecordID
        {
            get { return _recordID; }
        }
    }
}
