/*
 * An N2 point built either from one fixed-column row of a PRN file or from explicit values.
 * _ParseLine takes the tag from columns 0–6, where a '*' marks an output. It also takes the
 * 1-based point number from columns 9–18, the long name from 19–45 and the short name from 46–56.
 * The column constructors then cut a unit label at the Units offset. SetRegionIndex must be called
 * before the point has a type or value, and only does that when a value provider is present.
 * DecoratePoint attaches the read, write, override and release procedures; DecorateGatewayPoint
 * also multiplies the timeout by five.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Procedures;

namespace JALBERIO.FXCommProN2.Client
{
    class PRNPoint : GenericN2Point
    {
        #region Fields
        protected string _regionName;
        #endregion Fields

        #region Constructors
        /// <summary>
        /// No unit label is read; _uomLabel keeps the base class's initial value.
        /// </summary>
        public PRNPoint(string line, string deviceAddress, ICommProN2ValueProvider valueProvider)
        {
            _valueProvider = valueProvider;

            _timeout = 1;
            _retries = 3;
            _isOverridden = false;
            _disposed = false;

            _deviceAddress = deviceAddress;
            _permanence = ePermanence.Unknown;

            _ParseLine(line);
        }

        /// <summary>
        /// Builds a point from values already split out, with no row parsing. The region index is
        /// still unset until SetRegionIndex.
        /// </summary>
        public PRNPoint(string DeviceAddress, ICommProN2ValueProvider valueProvider, string uomLabel, string regionName, eDirection direction, string objectNumber, string sName, string lName)
        {
            _valueProvider = valueProvider;

            _timeout = 1;
            _retries = 3;
            _isOverridden = false;
            _disposed = false;

            _deviceAddress = DeviceAddress;
            _permanence = ePermanence.Unknown;
            _uomLabel = uomLabel;
            // The bare letters C and F get a degree sign, so "F" becomes "°F"; other labels are
            // kept as given.
            if (_uomLabel == "C" || _uomLabel == "F")
            {
                _uomLabel = "°" + _uomLabel;
            }
            _regionName = regionName;
            _direction = direction;
            _objectNumber = objectNumber;
            _longName = lName;
            _shortName = sName;
        }

        /// <summary>
        /// Every constructor sets the same defaults (timeout 1, retries 3, not overridden, not
        /// disposed, permanence unknown) before parsing.
        /// </summary>
        public PRNPoint(string line, int UomColumnPosition, string DeviceAddress, ICommProN2ValueProvider valueProvider)
        {
            _valueProvider = valueProvider;

            _timeout = 1;
            _retries = 3;
            _isOverridden = false;
            _disposed = false;

            _deviceAddress = DeviceAddress;
            _permanence = ePermanence.Unknown;

            _ParseLine(line);

            //has unit of measure column position
            if (line.Length >= UomColumnPosition)
            {
                _uomLabel = line.Substring(UomColumnPosition, line.Length - UomColumnPosition).Trim();
            }

            if (_uomLabel == "C" || _uomLabel == "F")
            {
                _uomLabel = "°" + _uomLabel;
            }
        }

        public PRNPoint(string line, int UomColumnPosition, int KeyColumnPosition, string DeviceAddress, ICommProN2ValueProvider valueProvider)
        {
            _valueProvider = valueProvider;

            _timeout = 1;
            _retries = 3;
            _isOverridden = false;
            _disposed = false;

            _deviceAddress = DeviceAddress;
            _permanence = ePermanence.Unknown;

            _ParseLine(line);

            //has unit of measure and keycolumn position
            if (line.Length >= UomColumnPosition)
            {
                // The unit runs from the Units column to 3 characters before the Key column. For
                // example, Units at 60 and Key at 70 gives 7 characters from 60. A row that ends
                // before that point gives the characters up to its end.
                _uomLabel = line.Substring(UomColumnPosition, Math.Min((KeyColumnPosition - UomColumnPosition) - 3, line.Length - UomColumnPosition)).Trim();
            }

            if (_uomLabel == "C" || _uomLabel == "F")
            {
                _uomLabel = "°" + _uomLabel;
            }
        }
        #endregion Constructors

        internal string RegionName
        {
            get
            {
                return _regionName;
            }
        }

        /// <summary>
        /// The index is stored as text. The type comes from the provider by byte index, so
        /// Convert.ToByte throws OverflowException for values outside 0–255.
        /// </summary>
        internal void SetRegionIndex(int index)
        {
            _regionIndex = index.ToString();
            if (_valueProvider != null)
            {
                _type = _valueProvider.GetTypeEx(Convert.ToByte(index));

                // Creates a fresh value of the new type, replacing any value from an earlier call.
                _value = _type.CreateValue(null);
            }
        }

        internal void DecoratePoint()
        {
            // Replaces any earlier procedure and operation lists, so calling this twice does not
            // duplicate entries.
            this._proceduresList = new List<IProcedure>();
            this._supportedOperations = new List<eKeyPointOperation>();
            this.AddReadPointFunctionality();

            this.AddWritePointFunctionality();
            this.AddOverridePointFunctionality();
            this.AddReleasePointFunctionality();   
        }

        internal void DecorateGatewayPoint()
        {
            DecoratePoint();
            // Runs after DecoratePoint, so the default timeout of 1 becomes 5.
            _timeout *= 5;
        }

        private void _ParseLine(string line)
        {
            // An empty row leaves the tag, direction, number and names unset. Any non-empty row
            // needs at least 57 characters, or Substring throws ArgumentOutOfRangeException.
            if (line.Length > 0)
            {
                _regionName = line.Substring(0, 7).Trim();

                // Drops the first character of the tag, so "*AO" becomes "AO"; a point without a
                // star is an input.
                if (_regionName.Contains("*"))
                {
                    _direction = eDirection.Output;
                    _regionName = _regionName.Remove(0, 1);
                }
                else
                {
                    _direction = eDirection.Input;
                }

                //convert point index to N2 address....
                int i = Convert.ToInt32(line.Substring(9, 10).Trim()) - 1;

                // For example, point number 12 in the file becomes object number "11";
                // PointWriteProcedure converts this text to a byte.
                _objectNumber = i.ToString();

                _longName = line.Substring(19, 27).Trim();
                _shortName = line.Substring(46, 11).Trim();
            }
        }
    }
}
