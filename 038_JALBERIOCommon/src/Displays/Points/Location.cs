/*
 * Serializable, mutable integer point whose text form is "x;y": ToString writes it and the string
 * constructor parses it back, so new Location("12;-5") gives X 12 and Y -5.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
    [Serializable()]
    public struct Location
    {
        private int _x;
        private int _y;

        public Location(int x, int y)
        {
            _x = x;
            _y = y;
        }

        public Location(String point)
        {
            String[] sSplit = point.Split(new Char[]{';'});
            _x = Int32.Parse(sSplit[0]);
            _y = Int32.Parse(sSplit[1]);
        }

        public int X { get { return _x; } set { _x = value; } }

        public int Y { get { return _y; } set { _y = value; } }

        public override string ToString()
        {
            return _x + ";" + _y;
        }
    }
}
