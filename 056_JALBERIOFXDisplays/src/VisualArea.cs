/*
 * Holds a display area's real and virtual row and column counts plus its background and foreground
 * colors, as an implementation of IVisualArea. An internal constructor sets all six values at
 * once. Public properties then read or overwrite each value on its own, with no checks tying the
 * virtual size to the real size or rejecting negative counts. String constants name nodes and
 * attributes for a hardware area and a virtual area.
 */
using System;
using System.Drawing;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// Serializable, so all six private fields travel with an instance under runtime serialization,
    /// while the static constants do not.
    /// </summary>
    [Serializable]
    public class VisualArea : IVisualArea
    {
        #region CONSTANTS

        /// <summary>
        /// Name strings for a hardware area node and its size and color attributes.
        /// </summary>
        public const string HWVISUALAREA_NODE          = "HWVisualArea";
        public const string A_HWVISUALAREA_SIZE        = "Size";
        public const string A_HWVISUALAREA_BGCOLOR     = "BgColor";
        public const string A_HWVISUALAREA_FGCOLOR     = "FgColor";

        /// <summary>
        /// Name strings for a virtual area node and its virtual size attribute.
        /// </summary>
        public const string VISUALAREA_NODE            = "VisualArea";
        public const string A_VISUALAREA_VIRTUALSIZE   = "VirtualSize";

        #endregion

        #region Private fields

        /// <summary>
        /// Visible grid size, stored apart from the virtual pair below, which may hold different
        /// values.
        /// </summary>
        private int   _rows;
        private int   _cols;
        private int   _virtualRows;
        private int   _virtualCols;
        
        private Color _bgColor;
        private Color _fgColor;

        #endregion

        #region Ctor
        
        /// <summary>
        /// Only code in this assembly can create instances; arguments go rows before cols, then the
        /// virtual pair, then background before foreground.
        /// </summary>
        internal VisualArea(int rows, int cols, int vRows, int vCols, Color bg, Color fg)
        {
            _rows           = rows;
            _cols           = cols;

            _virtualRows    = vRows;
            _virtualCols    = vCols;

            _bgColor        = bg;
            _fgColor        = fg;
        }

        #endregion
        #region IVisualArea MEMBERS

        public int Rows
        {
            get { return _rows; }
            set { _rows = value; }
        }

        public int Cols
        {
            get { return _cols; }
            set { _cols = value; }
        }

        public int VirtualRows
        {
            get { return _virtualRows; }
            set { _virtualRows = value; }
        }

        public int VirtualCols
        {
            get { return _virtualCols; }
            set { _virtualCols = value; }
        }
        
        public Color BackgroundColor
        {
            set { _bgColor = value; }
            get { return _bgColor; }
        }

        public Color ForegroundColor
        {
            set { _fgColor = value; }
            get { return _fgColor; }
        }

        #endregion
    }
}
