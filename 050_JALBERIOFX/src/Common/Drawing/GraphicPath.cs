/*
 * Holds an ordered list of points and converts it to and from text. Unless other separators are
 * given, "|" goes between points and ";" between coordinates.
 */
using System;
using System.Text;
using System.Collections.Generic;
using JALBERIO.Utilities.Drawing;
using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Common.Drawing
{
    [Serializable]
    public class GraphicPath : IGraphicPath
    {
        private IList<GraphicPoint> m_points = new List<GraphicPoint>();


        #region GraphicObject Members

        public IList<GraphicPoint> Points
        {
            get { return m_points; }
            // Replaces the list reference outright; Serialize and Parse work on whichever list is
            // current.
            set { m_points = value; }
        } 

        #endregion

        #region IStringConvertable Members

        public string Serialize()
        {
            return Serialize('|', ';');
        }

        /// <summary>
        /// Writes each point's text followed by the points separator, so the output ends with one.
        /// Two points come out as "p1|p2|", and an empty path gives an empty string.
        /// </summary>
        public string Serialize(char chPointsSeparator, char chXYSeparator)
        {
            StringBuilder sbBuilder = new StringBuilder();
            foreach (GraphicPoint point in m_points)
            {
                sbBuilder.Append(point.ToString(chXYSeparator));
                sbBuilder.Append(chPointsSeparator);
            }
            return sbBuilder.ToString();
        }

        public static GraphicPath Parse(string s)
        {
            return Parse(s, '|', ';');
        }

        /// <summary>
        /// Splitting text that ends with the separator yields an empty last piece. Any piece for
        /// which GraphicPoint.Parse returns null is left out, and a null s throws
        /// NullReferenceException from Split.
        /// </summary>
        public static GraphicPath Parse(string s, char chPointsSeparator, char chXYSeparator)
        {
            GraphicPath eltoReturn = new GraphicPath();
            string[] sPoints = s.Split(chPointsSeparator);
            for (int i = 0; i < sPoints.Length; i++)
            {
                GraphicPoint point = GraphicPoint.Parse(sPoints[i], chXYSeparator);
                if (point != null) eltoReturn.Points.Add(point);
            }
            return eltoReturn;
        }

        #endregion
    }
}
