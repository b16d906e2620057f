/*
 * Draws a scalable character-cell grid, like a small text display, and converts between cell
 * coordinates and pixels. Cell positions become pixels through ToX and ToY, which divide by ratios
 * recomputed at the start of each OnPaint, so drawing helpers called outside a paint use the
 * ratios of the last paint. mOffsetY selects which rows of the taller DisplaySize are shown in the
 * ViewSize window. MoveUp and MoveDown change it, repaint and raise VerticalScrolled. Mouse moves
 * and clicks are turned into cells by HitTest and raised as CellMouseMove and CellMouseClick,
 * while the public Draw helpers let callers paint text, frames and grab handles in cell units.
 */
namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Sizes, positions and offsets on this control are counted in character cells unless a member
    /// says pixels; the grab handle size and the text offsets are in pixels.
    /// </summary>
    public class Canvas : System.Windows.Forms.Control, IDisposable
    {
        //**************************************************************
        private const int GRID_DOT_SIZE = 1;
        #region OVERRIDDEN
        //**************************************************************
        protected override void Dispose(bool disposing)
        {
            // Managed objects are released only on the disposing path; the font objects sit inside
            // the components check, which passes whenever InitializeComponent has run in the
            // constructor.
            if (disposing && (components != null))
            {
                components.Dispose();
                if (this.mFontFamily != null)
                    this.mFontFamily.Dispose();
                if (this.mFontCollection != null)
                mFontCollection.Dispose();
                // Nulling the fields lets the null checks in the TextFontType setter and DrawText
                // see that no family is cached.
                this.mFontFamily = null;
                this.mFontCollection = null;
                // Keeps the finalizer from running later for an object that has already released
                // its resources.
                GC.SuppressFinalize(this);
            }

            // Reached on both paths, including the finalizer's call with disposing false, so the
            // base control always gets its own cleanup.
            base.Dispose(disposing);
        }
        #endregion
        //**************************************************************
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        //**************************************************************
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Full content size in cells; its height is the upper bound used when scrolling with
        /// MoveUp.
        /// </summary>
        private System.Drawing.Size mDisplaySize = new Size(20, 16);
        /// <summary>
        /// Visible window in cells; with the defaults, 16 display rows and 4 visible rows leave 16
        /// - 4 = 12 rows of scrolling.
        /// </summary>
        private System.Drawing.Size mViewSize = new Size(20, 4);
        /// <summary>
        /// Cells per pixel, recomputed in OnPaint; until the first paint both stay 1.0, so ToX and
        /// ToY return cell numbers unchanged.
        /// </summary>
        private float mRatioX = 1.0f;
        private float mRatioY = 1.0f;
        private Color mGridColor = Color.Yellow;
        /// <summary>
        /// Grid step in cells; the loops in DrawGridLines and DrawGridPoints advance by this
        /// amount.
        /// </summary>
        private Size mGridSize = new Size(GRID_DOT_SIZE, GRID_DOT_SIZE);
        private GridType mGridType = GridType.Line;
        private bool mHasGrid;
        /// <summary>
        /// First visible display row; MoveUp caps it at DisplaySize.Height - ViewSize.Height and
        /// MoveDown keeps it from going below 0.
        /// </summary>
        private int mOffsetY = 0;
        private float mTextSize = 14;
        private int mTextVerticalOffset = 0;
        private int mTextHorizontalOffset = 0;
        private System.Drawing.Color mTextColor =Color.Black;
        private System.Drawing.Color mFocusRectangleColor = System.Drawing.Color.White;
        private System.Drawing.Color mMultiFocusRectangleColor = System.Drawing.Color.Black;
        private System.Drawing.Color mOverflowColor = System.Drawing.Color.Red;
        private System.Drawing.Color mDragRectangleColor =System.Drawing.Color.Red;
        /// <summary>
        /// Alpha from 0 to 255 used for filled focus rectangles and grab handles.
        /// </summary>
        private Int32 mOpacityValue = 96;
        private FontType mFontType = FontType.DotMatrix;
        private System.Drawing.Text.PrivateFontCollection mFontCollection;
        /// <summary>
        /// Holds the paint Graphics only while OnPaint runs and is null otherwise.
        /// </summary>
        private Graphics mGraphics = null;
        private int mGrabHandleSize = 4;
        /// <summary>
        /// Written by CreateFontFamily; stays false until a family has been created.
        /// </summary>
        private bool _fontsInstalled = false;
        /// <summary>
        /// Last cell reported by HitTest during a mouse move; it is updated only while
        /// CellMouseMove has subscribers.
        /// </summary>
        private Point mCurrentMousePosition = Point.Empty;
        /// <summary>
        /// Alpha applied to the grid color for the dotted vertical grid lines.
        /// </summary>
        private int mVerticalGridLineAlpha = 96;
        private bool mDigitEffect = false;
        /// <summary>
        /// Alpha of the background glyph drawn under each character when DigitEffect is on.
        /// </summary>
        private int mDigitEffectAlpha = 16;
        /// <summary>
        /// Cached font family, created on demand in DrawText or replaced in the TextFontType
        /// setter.
        /// </summary>
        private FontFamily mFontFamily = null;
        //**************************************************************
        public Canvas()
            : base()
        {
            // With UserPaint the control paints itself in OnPaint, and DoubleBuffer draws into an
            // off-screen buffer first to avoid flicker.
            SetStyle(ControlStyles.UserPaint | ControlStyles.DoubleBuffer, true);
            InitializeComponent();
            base.BackColor = Color.OliveDrab;
        }
        //**************************************************************

        //**************************************************************
        ~Canvas() 
        {
            // Finalizer path: only the non-disposing branch runs, so the font objects are left
            // alone here.
            this.Dispose(false);
        }
        //**************************************************************
        [Category("Custom")]
        public System.Drawing.Size DisplaySize 
        {
            set
            {
                // Neither repaints nor clamps mOffsetY; a smaller height takes effect at the next
                // MoveUp.
                mDisplaySize = value;
            }
            get
            {
                return mDisplaySize;
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Size ViewSize 
        { 
            get { return mViewSize; }
            set
            {
                mViewSize = value;
                // Repaints because the cell-to-pixel ratios in OnPaint depend on ViewSize.
                this.Invalidate();
            } 
        }
        //**************************************************************
        [Category("Custom")]
        public bool Grid
        { 
            get { return mHasGrid; } 
            set 
            {
                mHasGrid = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Color GridColor 
        { 
            get { return mGridColor; }
            set 
            { 
                mGridColor = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Size GridSize 
        {
            get { return mGridSize; }
            set 
            { 
                mGridSize = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public GridType GridType
        {
            get { return mGridType; }
            set 
            {
                mGridType = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [System.ComponentModel.Category("Custom")]
        public bool FontsInstalled 
        {
            // Reflects the last CreateFontFamily call: true when the named family could be built,
            // false after it fell back to Arial from the catch.
            get { return _fontsInstalled; }
        }
        //**************************************************************
        public void MoveUp(int rows)
        {
            // Moving up raises the offset so later display rows come into view. Example: display
            // height 16, view height 4, offset 11, MoveUp(3) gives 14, which is capped to 12.
            mOffsetY += rows;

            // Only an upper cap is applied here; the lower bound of 0 is enforced in MoveDown.
            int maxY = (DisplaySize.Height - ViewSize.Height);
            if (mOffsetY > maxY)
                mOffsetY = maxY;

            this.Invalidate();
            // Raised on every call, even when the cap left the offset unchanged.
            this.OnVerticalScrolled();
        }
        //**************************************************************
        public void MoveUp()
        {
            MoveUp(1);
        }
        //**************************************************************
        public void MoveDown(int rows)
        {
            // Moving down lowers the offset toward row 0. Example: offset 1, MoveDown(3) gives -2,
            // which is raised to 0.
            mOffsetY -= rows;

            if (mOffsetY < 0)
                mOffsetY = 0;

            this.Invalidate();
            this.OnVerticalScrolled();
        }
        //**************************************************************
        public void MoveDown()
        {
            MoveDown(1);
        }
        //**************************************************************
        
        //**************************************************************
        [Category("Custom")]
        public float TextSize
        {
            get { return mTextSize; }
            set 
            {
                // The size is in pixels (GraphicsUnit.Pixel in DrawText), and a new Font is built
                // for each DrawText call, so the change applies at the next paint.
                mTextSize = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public int TextVerticalOffset
        {
            get { return mTextVerticalOffset; }
            set 
            {
                // Pixel offsets added after the cell position has been converted to pixels, for
                // fine alignment of glyphs inside their cells.
                mTextVerticalOffset = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public int TextHorizontalOffset
        {
            get { return mTextHorizontalOffset; }
            set 
            {
                mTextHorizontalOffset = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Color TextColor
        {
            get { return mTextColor; }
            set 
            {
                mTextColor = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Color FocusRectangleColor
        {
            get { return mFocusRectangleColor; }
            set 
            {
                mFocusRectangleColor = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Int32 SelectionOpacity
        {
            get { return mOpacityValue; }
            set 
            {
                // Alpha used by filled focus rectangles and grab handles.
                mOpacityValue = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public FontType TextFontType
        {
            get { return mFontType; }
            set 
            {
                // The new type must be stored before CreateFontFamily runs, because that method
                // switches on TextFontType.
                mFontType = value;
                if (mFontFamily != null)
                {
                    mFontFamily.Dispose();
                    mFontFamily = null;
                }
                    
                
                // Replaces the cached family immediately, so the following paint draws in the new
                // font and FontsInstalled is updated.
                mFontFamily = CreateFontFamily();
                this.Invalidate();
            }
        }
        //**************************************************************
        [Browsable(false)]
        public int OffsetY { get { return mOffsetY; } }
        
        //**************************************************************
        [Category("Custom")]
        public Color MultiFocusRectangleColor
        {
            get { return mMultiFocusRectangleColor; }
            set
            {
                // No repaint here; the new color shows at the next paint caused by something else.
                mMultiFocusRectangleColor = value;
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Color OverflowColor
        {
            get { return mOverflowColor; }
            set 
            {
                mOverflowColor = value;
                this.Invalidate();
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Color DragRectangleColor 
        {
            get { return mDragRectangleColor; }
            // No repaint; the color is read the next time DrawDragRectangle runs.
            set { mDragRectangleColor = value; }
        }
        //**************************************************************
        [Category("Custom")]
        public Int32 GrabHandleSize 
        {
            get { return mGrabHandleSize; }
            // Size of each handle in pixels, not cells, used directly by FillRectangle.
            set { mGrabHandleSize = value; }
        }
        //**************************************************************
        [Browsable(false)]
        public Boolean CanScrollVertically 
        {
            // True only when there are more display rows than visible rows, which is when MoveUp
            // can raise the offset above 0.
            get { return (DisplaySize.Height > ViewSize.Height); }
        }
        //**************************************************************
        [Category("Custom")]
        public Point CurrentMousePosition { get { return mCurrentMousePosition; } }
        //**************************************************************
        [Category("Custom")]
        public Int32 AlphaVerticalGridLine
        {
            get { return mVerticalGridLineAlpha; }
            set
            {
                // No repaint; the alpha is read at the next DrawGridLines call.
                mVerticalGridLineAlpha = value;
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Boolean DigitEffect
        {
            get { return mDigitEffect; }
            set
            {
                // No repaint; read per character in DrawText.
                mDigitEffect = value;
            }
        }
        //**************************************************************
        [Category("Custom")]
        public Int32 DigitEffectAlpha
        {
            get { return mDigitEffectAlpha; }
            set
            {
                mDigitEffectAlpha = value;
            }
        }
        //**************************************************************
        #region Base Control Overridden

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs pe)
        {
            try
            {
                // Exposes the paint Graphics through the internal Graphics property for the
                // duration of this paint.
                mGraphics = pe.Graphics;

                // Cells per pixel, with one pixel held back so the last cell edge lands on the
                // last pixel inside the control. Example: ViewSize.Width 20, ClientSize.Width 201
                // gives 0.1, so cell 20 maps to pixel 200.
                mRatioX = (float)ViewSize.Width / (ClientSize.Width - 1);
                mRatioY = (float)ViewSize.Height / (ClientSize.Height - 1);

                // Shifts drawing up by the pixel height of the hidden rows, so display row
                // mOffsetY appears at the top. Example: 4 rows over 101 pixels gives ratio 0.04;
                // offset 2 shifts by 50 pixels.
                if (mOffsetY > 0)
                    pe.Graphics.TranslateTransform(0, -ToY(mOffsetY));

                // The grid is drawn first so the design-time sample text is painted on top of it.
                DrawGrid(pe.Graphics);
                // The sample text starts at cell (0,0); when the offset is above 0 that cell is
                // outside the window, so IsPointVisible skips the text.
                if (this.DesignMode)
                    DrawText(pe.Graphics, this.TextColor, "HELLO WORLD!", 0, 0);

            }
            finally
            {
                // Runs even when drawing throws, so the Graphics property never keeps a Graphics
                // from a finished paint.
                mGraphics = null;
                base.OnPaint(pe);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // The cell event is raised before the base method raises the control's ordinary
            // MouseMove event.
            OnCellMouseMove(e);
            base.OnMouseMove(e);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            OnCellMouseClick(e);
            base.OnMouseClick(e);
        }
        #endregion
        //**************************************************************
        #region Protected Methods
        //**************************************************************
        protected virtual void OnCellMouseMove(MouseEventArgs e)
        {
            // HitTest runs only when someone listens, so CurrentMousePosition does not change
            // without subscribers.
            if (CellMouseMove != null)
            {
                this.mCurrentMousePosition = this.HitTest(e.X, e.Y);
                CellMouseMove(this, new CellMouseEventArgs(mCurrentMousePosition.X, mCurrentMousePosition.Y, e.Button));
            }
        }
        //**************************************************************
        protected virtual void OnCellMouseClick(MouseEventArgs e)
        {
            if (CellMouseClick != null)
            {
                // A click reports its cell but does not update CurrentMousePosition.
                Point point = HitTest(e.X, e.Y);
                CellMouseClick(this, new CellMouseEventArgs(point.X, point.Y, e.Button));
            }
        }
        //**************************************************************
        protected virtual void DrawGridLines(Graphics graphics)
        {
            //draw border
            using (Pen pen = new Pen(this.GridColor))
            {
                // Border drawn in cell units around ClientArea, which starts at row mOffsetY, so
                // after the paint translation it frames the visible window.
                DrawRectangle(graphics, this.GridColor, this.ClientArea.X, this.ClientArea.Y, this.ClientArea.Width, this.ClientArea.Height);
                //Horizontal Lines
                for (int y = 0; y < ViewSize.Height; y += GridSize.Height)
                {
                    // Adding mOffsetY compensates for the translation in OnPaint, so the rows of
                    // the window are drawn at its top. Each line spans the pixel width of the view
                    // given by Bounds.
                    float Y = ToY(y + mOffsetY);
                    graphics.DrawLine(pen, 0, Y, Bounds.Width, Y);
                }
                //Vertical
                Color gridLineColor = Color.FromArgb(this.AlphaVerticalGridLine, this.GridColor.R, this.GridColor.G, this.GridColor.B);
                // The pen is created first so its dash pattern can be set before the using block
                // takes ownership of it.
                Pen gridLinePen = new Pen(gridLineColor);
                // Dash of 1 pixel followed by a gap of 2 pixels, giving dotted vertical lines.
                gridLinePen.DashPattern = new float[] { 1, 2 };
                using (gridLinePen)
                {
                    for (int x = 0; x < ViewSize.Width; x += GridSize.Width)
                    {
                        Single X = ToX(x);
                        // Each dotted line runs down to the pixel position of the last visible
                        // row, offset by mOffsetY like the horizontal lines.
                        graphics.DrawLine(gridLinePen, X, this.mOffsetY, X, ToY(ViewSize.Height + mOffsetY));
                    }
                }
            }
        }
        //**************************************************************
        protected virtual void DrawGridPoints(Graphics graphics)
        {
            // Instead of lines, a one-pixel ellipse is drawn at the top-left corner of every
            // GridSize step in both directions.
            using (Pen pen = new Pen(this.GridColor))
            {
                for (int y = 0; y < ViewSize.Height; y += GridSize.Height)
                {
                    // Rows include mOffsetY for the same reason as in DrawGridLines: the paint
                    // translation subtracts it again.
                    float Y = ToY(y + mOffsetY);
                    for (int x = 0; x < ViewSize.Width; x += GridSize.Width)
                    {
                        float X = ToX(x);
                        graphics.DrawEllipse(pen, X, Y, 1, 1);
                    }
                }
            }
        }
        //**************************************************************
        private Rectangle Bounds
        {
            // Inside this class the name Bounds means this private property, not Control.Bounds:
            // it gives the pixel extent of the visible window, starting at 0,0.
            get
            {
                Rectangle rectangle = new Rectangle(0, 0, (int)ToX(ViewSize.Width), (int)ToY(ViewSize.Height));
                return rectangle;
            }
        }
        //**************************************************************
        protected float ToX(int x)
        {
            // Dividing by cells-per-pixel gives pixels. Example: ratio 0.1 and cell 5 give pixel
            // 50.
            return x / mRatioX;
        }
        //**************************************************************
        protected float ToY(int y)
        {
            // Same conversion for rows; callers add mOffsetY themselves when they need display
            // rows.
            return y / mRatioY;
        }
        //**************************************************************
        protected Point HitTest(int x, int y)
        {
            // Uses pixels per cell over the full client size, without the one-pixel reserve used
            // in OnPaint. Example: 200 pixels over 20 cells gives 10 pixels per cell, so mouse x
            // 57 gives 5.7, truncated to column 5.
            float widthRatio = (float)ClientSize.Width / ViewSize.Width;
            float heightRatio = (float)ClientSize.Height / ViewSize.Height;

            float X = x / widthRatio;
            int horizontalCoordinate = (int)X;
            int verticalCoordinate = (int)(y / heightRatio);

            // Adding the offset turns the visible row into a display row, matching the coordinates
            // that the Draw helpers and IsPointVisible expect.
            return new Point(horizontalCoordinate, verticalCoordinate + mOffsetY);
        }
        //**************************************************************
        public virtual Rectangle ClientArea
        {
            // The visible window in display cells; it is used for the grid border and the overflow
            // test.
            get { return new Rectangle(0, this.mOffsetY, ViewSize.Width, ViewSize.Height); ; }
        }
        //**************************************************************
        #endregion
        #region Graphik Implementation
        //**************************************************************
        internal Graphics Graphics
        {
            // Null except while OnPaint runs.
            get { return this.mGraphics; }
            set { this.mGraphics = value; }
        }
        //**************************************************************
        public void DrawText(Graphics graphics, Font font, Color color, string text, int x, int y)
        {
            // Only the starting cell is tested; characters that run past the right edge are still
            // drawn, but in OverflowColor.
            if (IsPointVisible(x, y))
            {
                // One color for the whole string: if its last cell leaves the window, every
                // character is drawn in OverflowColor.
                Color textColor = GetTextColor(x, y, text);
                // Same RGB as the text, with the alpha replaced by DigitEffectAlpha.
                Color digitColor = Color.FromArgb(this.DigitEffectAlpha, textColor);
                char[] charArray = text.ToCharArray();
                using (SolidBrush brush = new SolidBrush(textColor))
                using(SolidBrush backBrush = new SolidBrush(digitColor))
                {
                    foreach(char ch in charArray)
                    {
                        // A translucent "8" is drawn in the character's cell before the character
                        // itself, so the character is painted on top of it.
                        if (DigitEffect)
                            graphics.DrawString("8", font, backBrush, ToX(x) + TextHorizontalOffset, ToY(y) + TextVerticalOffset + 1);
                        // The extra pixel moves each glyph one pixel down from its converted cell
                        // position.
                        graphics.DrawString(ch.ToString(), font, brush, ToX(x) + TextHorizontalOffset, ToY(y) + TextVerticalOffset + 1);
                        // Each character takes exactly one cell, which matches MeasureText's
                        // one-cell-per-character width.
                        x++;
                    }
                }
            }
        }
        //**************************************************************
        protected Color GetTextColor(int x, int y, string text)
        {
            // The whole string gets one color, chosen by whether its measured extent fits inside
            // ClientArea.
            return IsOverflowText(x, y, text) ? this.OverflowColor : this.TextColor;
        }
        //**************************************************************
        protected virtual Size MeasureText(string text)
        {
            // One cell per character on a single row; subclasses can override this to change what
            // counts as overflow.
            return new Size(text.Length, 1);
        }
        //**************************************************************
        protected virtual void OnVerticalScrolled()
        {
            // Raised by MoveUp and MoveDown after they have invalidated the control.
            if (VerticalScrolled != null)
                VerticalScrolled(this, EventArgs.Empty);
        }
        //**************************************************************
        internal void DrawText(Graphics graphics, Color textColor, string text, int x, int y)
        {
            // The family is created on first use, so FontsInstalled stays false until text has
            // been drawn or TextFontType has been set.
            if (mFontFamily == null)
                mFontFamily = CreateFontFamily();

            // A new Font of TextSize pixels is built and disposed on every call, so size changes
            // need no cache invalidation.
            using (Font font = new Font(mFontFamily, TextSize, GraphicsUnit.Pixel))
            {
                this.DrawText(graphics, font, textColor, text, x, y);
            }
        }
        //**************************************************************
        //**************************************************************
        public void DrawRectangle(Graphics graphics, Color color, int x, int y, int width, int height)
        {
            // One-pixel pen at full opacity.
            DrawRectangle(graphics, color, 1, 255, x, y, width, height);
        }
        //**************************************************************
        public void DrawRectangle(Graphics graphics, Color color, int penWidth, int alpha,
                                   int x, int y, int width, int height)
        {
            if (IsPointVisible(x, y))
            {
                // The alpha argument replaces the color's own alpha.
                Color backColor = Color.FromArgb(alpha, color);
                // The frame is moved inward by penWidth - 1 pixels on each side. Example: pen
                // width 3 moves the frame in by 2 pixels and makes it 4 pixels narrower and
                // shorter.
                int inflation = penWidth - 1;
                using (Pen pen = new Pen(backColor, (float)penWidth))
                {
                    graphics.DrawRectangle(pen, ToX(x)+ inflation, ToY(y) + inflation, ToX(width) - (2 * inflation), ToY(height) - (2 * inflation));
                }
            }
        }
        //**************************************************************
        public void DrawViewAreaBorder(Graphics graphics, Color color, int penWidth, int alpha,
                                        int x, int y, int width, int height)
        {
            // Same drawing as DrawRectangle, with the same visibility check on the top-left cell.
            DrawRectangle(graphics, color, penWidth, alpha, x, y, width, height);
        }
        //**************************************************************
        public void DrawFocusRectangle(Graphics graphics, Color color, int x, int y,
                                      int width, int height, bool fillInterior)
        {
            if (IsPointVisible(x, y))
            {
                using(Pen pen = new Pen(color))
                {
                    pen.DashPattern = new float[] { 1, 2 };
                    // Moved one pixel right and down from the cell corner; width and height are
                    // converted to pixels separately.
                    Rectangle rectangle = new Rectangle((int)ToX(x) + 1, (int)ToY(y) + 1, (int)ToX(width), (int)ToY(height));
                    // Either a dotted outline or a fill at SelectionOpacity; the dash pattern
                    // affects only the outline.
                    if (!fillInterior)
                        graphics.DrawRectangle(pen, rectangle);
                    else
                    {
                        Color backColor = Color.FromArgb(this.SelectionOpacity, (int)color.R, (int)color.G, (int)color.B);
                        using (Brush brush = new SolidBrush(backColor))
                        {
                            graphics.FillRectangle( brush, rectangle);
                        }
                    }
                }
            }
        }
        //**************************************************************
        public void DrawFocusRectangle(Graphics graphics, int x, int y,
                                       int width, int height, bool showGrabHandles, bool multiSelection)
        {
            if (IsPointVisible(x, y))
            {
                // Copied once so all six handles use the same size during this call.
                int grabHandleSize = GrabHandleSize;
                // showGrabHandles is passed as fillInterior, so a frame with handles is filled and
                // a frame without them is only outlined.
                this.DrawFocusRectangle(graphics, FocusRectangleColor, x, y, width, height, showGrabHandles);
                if (showGrabHandles)
                {
                    // Built without the one-pixel shift used for the frame, so the handles sit on
                    // the exact cell corners.
                    Rectangle rectangle = new Rectangle((int)ToX(x), (int)ToY(y), (int)ToX(width), (int)ToY(height));
                    // The multi-selection color applies only to the handles; the frame above
                    // always uses FocusRectangleColor.
                    Color color = multiSelection ? this.MultiFocusRectangleColor : this.FocusRectangleColor;
                    Color backColor = Color.FromArgb(this.SelectionOpacity, (int)color.R, (int)color.G, (int)color.B);
                    using (Brush brush = new SolidBrush(backColor))
                    {
                        //upper left corner
                        graphics.FillRectangle(brush, rectangle.X, rectangle.Y, grabHandleSize, grabHandleSize);
                        //lower left corner
                        graphics.FillRectangle(brush, rectangle.X, rectangle.Y + rectangle.Height - grabHandleSize, grabHandleSize, grabHandleSize);
                        //upper right corner
                        graphics.FillRectangle(brush, rectangle.X + rectangle.Width - grabHandleSize, rectangle.Y, grabHandleSize, grabHandleSize);
                        //lower rigth corner
                        graphics.FillRectangle(brush, rectangle.X + rectangle.Width - grabHandleSize, rectangle.Y + rectangle.Height - grabHandleSize, grabHandleSize, grabHandleSize);
                        // Middle handles are added only when the frame is wider than two handles.
                        // Example: handle size 4 and width 8 give corners only, while width 9 adds
                        // middle handles at X + 4 - 2.
                        if (rectangle.Width > 2 * grabHandleSize)
                        {
                            //rectangle middle up
                            graphics.FillRectangle(brush, rectangle.X + rectangle.Width / 2 - grabHandleSize / 2, rectangle.Y, grabHandleSize, grabHandleSize);
                            //rectangle middle down
                            graphics.FillRectangle(brush, rectangle.X + rectangle.Width / 2 - grabHandleSize / 2, rectangle.Y + rectangle.Height - grabHandleSize, grabHandleSize, grabHandleSize);
                        }
                    }
                }
            }
        }
        //**************************************************************
        public void DrawDragRectangle(Graphics graphics, Rectangle rectangle, bool fillIterior)
        {
            // Checked here and again in DrawFocusRectangle; the rectangle is in cell units.
            if(this.IsPointVisible(rectangle.X, rectangle.Y))
                this.DrawFocusRectangle(graphics, DragRectangleColor,
                                    rectangle.X, rectangle.Y,
                                    rectangle.Width, rectangle.Height, fillIterior);
        }
        //**************************************************************
        public void DrawFocusRectangle(Graphics graphics, Rectangle rectangle, bool showGrabHandles, bool multipleSelection)
        {
            // Unpacks the rectangle for the overload that draws the frame and its grab handles.
            this.DrawFocusRectangle(graphics, rectangle.X, rectangle.Y,
                                    rectangle.Width, rectangle.Height, showGrabHandles, multipleSelection);
        }
        //**************************************************************
        public void DrawFilledRectangle(Graphics graphics, Color color, int alpha, int x, int y, int width, int height)
        {
            // Skipped when the top-left cell is outside the visible window, like the other Draw
            // helpers.
            if (IsPointVisible(x, y))
            {
                Color backColor = Color.FromArgb(alpha, color);

                using (SolidBrush brush = new SolidBrush(backColor))
                {
                    // No pen inset here; the fill covers exactly the converted cell area.
                    graphics.FillRectangle(brush, ToX(x), ToY(y), ToX(width), ToY(height));
                }
            }
        }
        //**************************************************************
        protected bool IsPointVisible(int x, int y)
        {
            // Visible rows run from mOffsetY up to, but not including, mOffsetY + ViewSize.Height,
            // because Contains excludes the right and bottom edges. Example: view 20x4 and offset
            // 2 make rows 2 to 5 visible, but not row 6.
            Rectangle clip = new Rectangle(0, mOffsetY, ViewSize.Width, ViewSize.Height);
            return clip.Contains(new Point(x, y));
        }
        //**************************************************************
        private System.Drawing.FontFamily CreateFontFamily()
        {
            FontFamily family = null;
            try
            {
                // Set before the lookup, so it stays true on the default branch and is cleared
                // only by the catch below.
                _fontsInstalled = true;
                switch (this.TextFontType)
                {
                    case FontType.DotMatrix:
                        // Creating a FontFamily by name throws when no installed family has that
                        // name, which sends control to the catch.
                        family = new FontFamily("DotMatrix");
                        break;
                    case FontType.Segment7:
                        family = new FontFamily("7 Segment");
                        break;
                    case FontType.Segment:
                        family = new FontFamily("Digital Readout");
                        break;
                    default:
                        return new FontFamily("Arial");
                }
                
                return family;
            }
            catch
            {
                // Any failure to create the family falls back to Arial and reports the font as not
                // installed.
                _fontsInstalled = false;
                return new FontFamily("Arial");
            }
        }
        //****************************************************************
        private FontFamily CreateFontFamilyOld()
        {
            System.Drawing.Text.PrivateFontCollection fc1 = null;
            try
            {
                // The font bytes come from the assembly resources chosen by TextFontType; any type
                // without a resource goes to Arial.
                byte[] fontData = null;

                switch (TextFontType)
                {
                    case FontType.DotMatrix:
                        fontData = Properties.Resources.DotMatrix;
                        break;
                    case FontType.Segment7:
                        fontData = Properties.Resources.Segment7;
                        break;
                    case FontType.Segment:
                        fontData = Properties.Resources.Segment;
                        break;
                    default:
                        return new FontFamily("Arial");
                }
                

                if (fc1 != null)
                    fc1.Dispose();

                fc1 = new System.Drawing.Text.PrivateFontCollection();
                // AddMemoryFont needs unmanaged memory, so the bytes are copied into a block that
                // is freed right after the font is added.
                IntPtr fontPtr = Marshal.AllocCoTaskMem(fontData.Length);
                Marshal.Copy(fontData, 0, fontPtr, fontData.Length);
                fc1.AddMemoryFont(fontPtr, fontData.Length);
                Marshal.FreeCoTaskMem(fontPtr);

                // The family is looked up by the name of the first family in the collection that
                // was just filled.
                FontFamily family = new FontFamily(fc1.Families[0].Name, mFontCollection);
                return family;
            }
            catch
            {
                // Any failure during loading falls back to Arial.
                return new FontFamily("Arial");
            }
        }
        //**************************************************************
        private bool IsOverflowText(int x, int y, string text)
        {
            // The text's lower-right cell is found from its measured size. Example: "HELLO" at
            // column 17 ends at 17 + 5 - 1 = 21, outside a 20-column window; at column 15 it ends
            // at 19 and fits.
            Size size = MeasureText(text);
            Point lowerRight = new Point(x + size.Width - 1, y + size.Height - 1);

            return !ClientArea.Contains(lowerRight);
        }
        //**************************************************************
        private void DrawGrid(Graphics graphics)
        { 
        	// With Grid off, no border, lines or points are drawn.
        	if (!Grid) return;
			
			// Line draws lines; any other GridType draws points.
			if (GridType == GridType.Line)
				DrawGridLines(graphics);
			else 
				DrawGridPoints(graphics);
		}
		#endregion
        //**************************************************************
		public event EventHandler<CellMouseEventArgs> CellMouseMove;
        //**************************************************************
		public event EventHandler<CellMouseEventArgs> CellMouseClick;
        //**************************************************************
		public event EventHandler<EventArgs> VerticalScrolled;
        //**************************************************************

    }
}
