using System;
using JALBERIO.Utilities.Drawing;
using JALBERIO.Common.Drawing;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace JALBERIO.FX.Common.Drawing
{
    /// <summary>
    /// Shared appearance and placement data for drawable objects; subclasses only supply
    /// GraphicObjectID.
    /// </summary>
    [Serializable]
    public abstract class GraphicObject : IGraphicObject
    {
        #region Variables

        /// <summary>
        /// Object Key.
        /// </summary>
        private string m_strKey;

        /// <summary>
        /// Color for external label.
        /// </summary>
        private Color m_foreColor;

        /// <summary>
        /// Color for background.
        /// </summary>
        private Color m_backColor;

        /// <summary>
        /// Color of border.
        /// </summary>
        protected Color m_borderColor;

        /// <summary>
        /// Width of border.
        /// </summary>
        protected int m_borderWidth;

        /// <summary>
        /// Shape type.
        /// </summary>
        private eShapeType m_shapeType;

        /// <summary>
        /// Location.
        /// </summary>
        private GraphicPoint m_location;

        /// <summary>
        /// Size.
        /// </summary>
        private Size m_size;

        private DashStyle m_borderStyle;

        #endregion

        #region Properties

        public DashStyle BorderStyle
        {
            get { return m_borderStyle; }
            set { m_borderStyle = value; }
        }

        /// <summary>
        /// Gets/Sets for background.
        /// </summary>
        public Color BackColor
        {
            get { return m_backColor; }
            set { m_backColor = value; }
        }

        /// <summary>
        /// Gets/Sets the color of border.
        /// </summary>
        public Color BorderColor
        {
            get { return m_borderColor; }
            set { m_borderColor = value; }
        }

        /// <summary>
        /// Gets/Sets the width of border.
        /// </summary>
        public int BorderWidth
        {
            get { return m_borderWidth; }
            set { m_borderWidth = value; }
        }

        /// <summary>
        /// Gets/Sets the shape type.
        /// </summary>
        public eShapeType ShapeType
        {
            get { return m_shapeType; }
            set { m_shapeType = value; }
        }

        /// <summary>
        /// Gets or sets Size for this visualization.
        /// </summary>
        public Size Size
        {
            get { return m_size; }
            set { m_size = value; }
        }

        /// <summary>
        /// Gets/Sets Location for this visualization.
        /// </summary>
        public GraphicPoint Location
        {
            get { return m_location; }
            set { m_location = value; }
        }

        /// <summary>
        /// Gets/Sets the color for external label.
        /// </summary>
        public Color ForeColor
        {
            get { return m_foreColor; }
            set { m_foreColor = value; }
        }

        /// <summary>
        /// Gets/Sets the Object key.
        /// </summary>
        public string Key
        {
            get { return m_strKey; }
            set { m_strKey = value; }
        }


        #endregion

        #region IGraphicObject Members

        /// <summary>
        /// Identifies the concrete kind so callers can switch on it without type tests.
        /// </summary>
        public abstract eGraphicObjectID GraphicObjectID
        {
            get;
        }

        #endregion
    }
}
