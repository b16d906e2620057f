/*
 * A text label shown as a graphic object: it adds alignment, font and text to the base object's
 * colors, border, shape, size and location, and reports the Label kind.
 */
using System;
using System.Drawing;
using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Common.Drawing
{
    [Serializable]
    public class GraphicLabel : GraphicObject, IGraphicLabel
    {
        /// <summary>
        /// Starts with a black border one unit wide; Font and Text stay null until assigned.
        /// </summary>
        public GraphicLabel()
        {
            m_borderColor = Color.Black;
            m_borderWidth = 1;
        }

        #region Variables

        /// <value>Text alignment.</value>
        private ContentAlignment m_alignment;
        private Font m_font;
        private string m_text;

        #endregion

        #region Properties

        public ContentAlignment TextAlignment
        {
            get { return m_alignment; }
            set { m_alignment = value; }
        }

        public Font Font
        {
            get { return m_font; }
            set { m_font = value; }
        }

        public string Text
        {
            get { return m_text; }
            set { m_text = value; }
        }
        #endregion

        /// <summary>
        /// Lets code holding only IGraphicObject tell a label apart from the other graphic object
        /// kinds.
        /// </summary>
        public override eGraphicObjectID GraphicObjectID
        {
            get { return eGraphicObjectID.Label; }
        }
    }
}
