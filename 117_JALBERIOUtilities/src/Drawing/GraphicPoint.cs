using System;
using System.Globalization;

namespace JALBERIO.Utilities.Drawing
{
    /// <summary>
    /// A position on a drawing canvas, written as "x;y" or with another separator.
    /// </summary>
    [Serializable]
    public class GraphicPoint
    {
        private int m_x;
        private int m_y;

        public GraphicPoint(int x, int y)
        {
            m_x = x;
            m_y = y;
        }

        public int X
        {
            get { return m_x; }
            set { m_x = value; }
        }

        public int Y
        {
            get { return m_y; }
            set { m_y = value; }
        }

        public static GraphicPoint Parse(string s)
        {
            return Parse(s, ';');
        }

        /// <summary>
        /// Reads "x&lt;separator&gt;y". Null or empty text gives null; anything else that is not
        /// two integers throws FormatException.
        /// </summary>
        public static GraphicPoint Parse(string s, char separator)
        {
            if (string.IsNullOrEmpty(s))
                return null;

            string[] parts = s.Split(separator);
            if (parts.Length != 2)
                throw new FormatException("\"" + s + "\" is not a point");
            return new GraphicPoint(int.Parse(parts[0], CultureInfo.InvariantCulture), int.Parse(parts[1], CultureInfo.InvariantCulture));
        }

        public string ToString(char separator)
        {
            return m_x.ToString(CultureInfo.InvariantCulture) + separator + m_y.ToString(CultureInfo.InvariantCulture);
        }

        public override string ToString()
        {
            return ToString(';');
        }
    }
}
