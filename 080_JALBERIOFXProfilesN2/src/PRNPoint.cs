/*
 * Parses one point line of a report table by fixed column positions into region name, direction,
 * address, names and, optionally, a unit label; the properties expose the results.
 */
namespace JALBERIO.FX.Profiles.N2
{
    using System;

    using JALBERIO.Common.Items;
    using JALBERIO.Common.Network.N2;

    internal class PRNPoint : IPRNPoint
    {
        protected eDirection _direction;
        protected String _regionName;           // index to N2 region bucket (AI,BI,...)
        protected String _regionIndex;          // index to Point
        protected String _objectNumber;
        protected String _uomLabel;
        protected String _shortName;
        protected String _longName;

        public PRNPoint(String line)
        {
            _ParseLine(line);
        }

        /// <summary>
        /// Takes the unit label as everything from UomColumnPosition to the end of the line,
        /// trimmed, and turns a bare C or F into °C or °F. When the line is shorter than
        /// UomColumnPosition, the label stays null.
        /// </summary>
        public PRNPoint(String line, int UomColumnPosition)
        {
            _ParseLine(line);
            if (line.Length >= UomColumnPosition)
                _uomLabel = line.Substring(UomColumnPosition, line.Length - UomColumnPosition).Trim();

            if (_uomLabel == "C" || _uomLabel == "F")
                _uomLabel = "°" + _uomLabel;
        }

        /// <summary>
        /// Like the two-argument form, but the unit text ends three characters before
        /// KeyColumnPosition or at line end, whichever comes first; with UomColumnPosition 59,
        /// KeyColumnPosition 79 and a 90-character line it reads characters 59 to 75.
        /// </summary>
        public PRNPoint(String line, int UomColumnPosition, int KeyColumnPosition)
        {
            _ParseLine(line);
            if (line.Length >= UomColumnPosition)
                _uomLabel = line.Substring(UomColumnPosition, Math.Min(KeyColumnPosition - 3, line.Length) - UomColumnPosition).Trim();

            if (_uomLabel == "C" || _uomLabel == "F")
                _uomLabel = "°" + _uomLabel;
        }

        public eDirection Direction
        {
            get { return _direction; }
        }

        public String UoMLabel
        {
            get { return _uomLabel; }
        }

        public String ShortName
        {
            get { return _shortName; }
        }

        public String LongName
        {
            get { return _longName; }
        }

        public UInt16 ObjectNumber
        {
            // Converts the stored text on each read, so it returns the address as written in the
            // file, which PRNBuilder makes 1-based; non-numeric text throws FormatException.
            get { return Convert.ToUInt16(_objectNumber); }
            set { _objectNumber = value.ToString(); }
        }

        internal String RegionName
        {
            get { return _regionName; }
        }
        internal void SetRegionIndex(int index)
        {
            _regionIndex = index.ToString();
        }

        /// <summary>
        /// Offsets follow PRNBuilder's layout: columns 0-6 hold the marker and region, 9-18 the
        /// address, 19-45 the long name and 46-56 the short name, so a non-empty line shorter than
        /// 57 characters makes Substring throw. For " *AI   ..." the region trims to "*AI", is
        /// marked Input and loses its first character, giving "AI".
        /// </summary>
        private void _ParseLine(String line)
        {
            if (line.Length > 0)
            {
                _regionName = line.Substring(0, 7).Trim();
                if (_regionName.Contains("*"))
                {
                    _direction = eDirection.Input;
                    _regionName = _regionName.Remove(0, 1);
                }
                else
                {
                    _direction = eDirection.Output;
                }
                _objectNumber = line.Substring(9, 10).Trim();
                _longName = line.Substring(19, 27).Trim();
                _shortName = line.Substring(46, 11).Trim();
            }
        }
    }
}
