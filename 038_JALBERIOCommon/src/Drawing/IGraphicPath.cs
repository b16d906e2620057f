using System.Collections.Generic;
using System.Linq;

using JALBERIO.Utilities.Drawing;

namespace JALBERIO.Common.Drawing
{
    /// <summary>
    /// Connection line stored as a list of points and convertible to text.
    /// </summary>
    public interface IGraphicPath:IStringConvertable
    {
        /// <summary>
        /// Path to the source from its associated target
        /// </summary>
        IList<GraphicPoint> Points { get; set; }

        /// <summary>
        /// Serialize a GraphicPath object (a list of points)
        /// by using the passed delimiters for separating points and X-Y values
        /// </summary>
        /// <param name="chPointsSeparator"></param>
        /// <param name="chXYseparator"></param>

        string Serialize(char chPointsSeparator, char chXYseparator);
    }
}
