using JALBERIO.Common.Utilities;
using System;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Represent an absolute location on a page
    /// </summary>
    [Serializable]
    public struct Location
    {
        /// <summary>
        /// Both coordinates are fixed at construction; the struct has no setters, so a moved point
        /// needs a new Location.
        /// </summary>
        private int _x;
        private int _y;

        public Location(int x, int y)
        {
            _x = x;
            _y = y;
        }

        /// <summary>
        /// Expects "x;y", the same form ToString writes, so a saved location parses back to equal
        /// values; a missing part or a non-integer makes int.Parse or the index throw.
        /// </summary>
        public Location(string point)
        {
            // split the string
            string[] coords = point.Split(';');

            _x = int.Parse(coords[0]);
            _y = int.Parse(coords[1]);

        }

        // Properties
        public int X { get { return _x; } }

        public int Y { get { return _y; } }

        // Methods

        /// <summary>
        /// Return a string representing the point
        /// </summary>
        public override string ToString()
        {
            // Example: Location(3, 7) gives "3;7", which the string constructor reads back as X=3,
            // Y=7.
            return _x.ToString() + ";" + _y.ToString();
        }
    }
}
