// Stand-in for SoftwareFX ChartFX: the Chart control, drawing each series it holds as a line in its pane.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace SoftwareFX.ChartFX
{
    public class Chart : Control
    {
        /// <summary>The built-in command that shows or hides the data table.</summary>
        internal const int CMD_DATA_EDITOR = 29455;
        private const int APPEND_POINTS = 0x80;
        private const int MARGIN = 40;

        private static readonly Color[] _palette = { Color.Blue, Color.Red, Color.Green, Color.DarkOrange,
            Color.Purple, Color.Teal, Color.Brown, Color.Magenta };

        private ValueCollection _values = new ValueCollection();
        private LabelCollection _legend = new LabelCollection();
        private SeriesAttributesCollection _series = new SeriesAttributesCollection();
        private PaneCollection _panes = new PaneCollection();
        private AxisCollection _axis;
        private CommandCollection _commands;
        private ToolBar _toolBar;
        private ToolStrip _toolStrip = new ToolStrip();
        private DataGridView _dataTable;
        private bool _toolBarDirty = true;
        private bool _showToolBar;
        private bool _menuBar;
        private bool _zoom;
        private bool _scrollable;
        private Gallery _gallery;
        private int _lineWidth = 1;
        private MarkerShape _markerShape;
        private ChartType _typeMask;
        private ChartTypeEx _typeEx;
        private int _dragStart = -1;
        private Rectangle _plot;
        private double _xMin;
        private double _xMax;

        public event CommandUIEventHandler UserCommand;

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            BackColor = Color.White;
            _axis = new AxisCollection(this);
            _commands = new CommandCollection(this);
            _toolBar = new ToolBar(this, _commands);
            _toolStrip.Visible = false;
            Controls.Add(_toolStrip);
        }

        #region Properties

        public Gallery Gallery
        {
            get { return _gallery; }
            set { _gallery = value; Invalidate(); }
        }

        public int LineWidth
        {
            get { return _lineWidth; }
            set { _lineWidth = value; Invalidate(); }
        }

        public MarkerShape MarkerShape
        {
            get { return _markerShape; }
            // The marker shape is stored but never drawn in this stub, so no point markers appear
            // whatever the value; ChartFX draws its point markers in that shape.
            set { _markerShape = value; }
        }

        /// <summary>The number of points.</summary>
        public int NValues
        {
            get { return _values.Points; }
            set { _values.Resize(_values.SeriesCount, value); Invalidate(); }
        }

        public bool ToolBar
        {
            get { return _showToolBar; }
            set { _showToolBar = value; _toolStrip.Visible = value; }
        }

        public ToolBar ToolBarObj
        {
            get { return _toolBar; }
        }

        public CommandCollection Commands
        {
            get { return _commands; }
        }

        public bool MenuBar
        {
            get { return _menuBar; }
            // This stub only stores the flag and shows no menu bar; ChartFX shows its menu bar
            // when this is set.
            set { _menuBar = value; }
        }

        public SeriesAttributesCollection Series
        {
            get { return _series; }
        }

        public PaneCollection Panes
        {
            get { return _panes; }
        }

        public AxisCollection Axis
        {
            get { return _axis; }
        }

        public Axis AxisY
        {
            get { return _axis[0]; }
        }

        public Axis AxisX
        {
            get { return _axis[2]; }
        }

        public ValueCollection Value
        {
            get { return _values; }
        }

        /// <summary>The point legends, shown under the X axis.</summary>
        public LabelCollection Legend
        {
            get { return _legend; }
        }

        /// <summary>When set, dragging the mouse across the plot zooms the X axis to that range.</summary>
        public bool Zoom
        {
            get { return _zoom; }
            set { _zoom = value; }
        }

        public bool Scrollable
        {
            get { return _scrollable; }
            // This stub only stores the flag: no scroll bar is shown, and a zoomed view can be
            // moved only through the axis scroll members. ChartFX gives a zoomed axis a scroll bar
            // when this is set.
            set { _scrollable = value; }
        }

        public ChartType TypeMask
        {
            get { return _typeMask; }
            set { _typeMask = value; }
        }

        public ChartTypeEx TypeEx
        {
            get { return _typeEx; }
            set { _typeEx = value; }
        }

        #endregion

        #region Data

        /// <summary>
        /// Opens the data for writing. With the 0x80 flag nPoints points are appended and point
        /// indexes count from the first of them; otherwise non-zero sizes set the table size.
        /// </summary>
        public void OpenData(COD cod, int nSeries, int nPoints)
        {
            int series = Math.Max(nSeries, _values.SeriesCount);
            if (((int)cod & APPEND_POINTS) != 0)
            {
                int first = _values.Points;
                _values.Resize(series, first + nPoints);
                _values.Offset = first;
                _legend.Offset = first;
            }
            else if (nSeries > 0 || nPoints > 0)
                _values.Resize(nSeries > 0 ? nSeries : _values.SeriesCount, nPoints > 0 ? nPoints : _values.Points);
        }

        public void CloseData(COD cod)
        {
            _values.Offset = 0;
            _legend.Offset = 0;
            if (_dataTable != null && _dataTable.Visible)
                FillDataTable();
            Invalidate();
        }

        public void ClearData(ClearDataFlag flags)
        {
            if ((flags & ClearDataFlag.Values) != 0)
                _values.Clear();
            if ((flags & ClearDataFlag.Legends) != 0)
                _legend.Clear();
            Invalidate();
        }

        public void RecalcScale()
        {
            Invalidate();
        }

        #endregion

        #region Toolbar and data table

        internal void ToolBarChanged()
        {
            _toolBarDirty = true;
            Invalidate();
        }

        private void BuildToolStrip()
        {
            _toolBarDirty = false;
            _toolStrip.Items.Clear();
            for (int i = 0; i < _toolBar.Length; i++)
            {
                int id = _toolBar[i];
                if (id == 0)
                {
                    _toolStrip.Items.Add(new ToolStripSeparator());
                    continue;
                }
                Command command = _commands[id];
                ToolStripItem item;
                if (command.SubCommandID.Items.Count > 0)
                {
                    ToolStripDropDownButton dropDown = new ToolStripDropDownButton();
                    foreach (int subId in command.SubCommandID.Items)
                    {
                        Command sub = _commands[subId];
                        ToolStripMenuItem subItem = new ToolStripMenuItem(sub.Text);
                        subItem.Checked = sub.Checked;
                        subItem.Enabled = sub.Enabled;
                        subItem.Tag = subId;
                        subItem.Click += new EventHandler(CommandItem_Click);
                        dropDown.DropDownItems.Add(subItem);
                    }
                    item = dropDown;
                }
                else
                {
                    ToolStripButton button = new ToolStripButton();
                    button.Checked = command.Checked;
                    button.Click += new EventHandler(CommandItem_Click);
                    item = button;
                }
                item.Tag = id;
                item.Enabled = command.Enabled;
                item.ToolTipText = command.Text;
                item.Image = _commands.GetPicture(command.Picture);
                item.DisplayStyle = item.Image != null ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.Text;
                item.Text = command.Text;
                _toolStrip.Items.Add(item);
            }
        }

        private void CommandItem_Click(object sender, EventArgs e)
        {
            PerformCommand((int)((ToolStripItem)sender).Tag);
        }

        /// <summary>
        /// What a click on a command does: the data-table command shows or hides the table, a
        /// toggle flips its Checked state; every other command is raised as UserCommand.
        /// </summary>
        internal void PerformCommand(int id)
        {
            if (id == CMD_DATA_EDITOR)
            {
                ShowDataTable(_dataTable == null || !_dataTable.Visible);
                return;
            }
            Command command = _commands[id];
            if (command.Style == CommandStyle.Toggle)
                command.Checked = !command.Checked;
            CommandUIEventHandler handler = UserCommand;
            if (handler != null)
                handler(this, new CommandUIEventArgs(id));
        }

        private void ShowDataTable(bool show)
        {
            if (_dataTable == null)
            {
                _dataTable = new DataGridView();
                _dataTable.Dock = DockStyle.Bottom;
                _dataTable.ReadOnly = true;
                _dataTable.AllowUserToAddRows = false;
                _dataTable.RowHeadersVisible = false;
                _dataTable.Height = Height / 3;
                Controls.Add(_dataTable);
            }
            _dataTable.Visible = show;
            if (show)
                FillDataTable();
            Invalidate();
        }

        private void FillDataTable()
        {
            _dataTable.Rows.Clear();
            _dataTable.Columns.Clear();
            _dataTable.Columns.Add("point", "");
            for (int s = 0; s < _values.SeriesCount; s++)
                _dataTable.Columns.Add("s" + s, s < _series.Count ? _series[s].Legend : "");
            for (int p = 0; p < _values.Points; p++)
            {
                object[] row = new object[_values.SeriesCount + 1];
                row[0] = _legend[p] != null ? _legend[p] : p.ToString();
                for (int s = 0; s < _values.SeriesCount; s++)
                    row[s + 1] = _values[s, p] >= ValueCollection.Hidden ? "" : _values[s, p].ToString();
                _dataTable.Rows.Add(row);
            }
        }

        #endregion

        #region Drawing

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_toolBarDirty)
                BuildToolStrip();

            Graphics g = e.Graphics;
            int top = _toolStrip.Visible ? _toolStrip.Bottom : 0;
            int bottom = _dataTable != null && _dataTable.Visible ? _dataTable.Top : ClientSize.Height;
            _plot = new Rectangle(MARGIN, top + 4, ClientSize.Width - MARGIN - 8, bottom - top - 24);
            if (_plot.Width <= 0 || _plot.Height <= 0)
                return;

            GetXRange(out _xMin, out _xMax);

            // The panes shown, top to bottom, with their share of the height.
            List<int> shown = new List<int>();
            double total = 0;
            if (_panes.Count == 0)
            {
                shown.Add(0);
                total = 1;
            }
            for (int i = 0; i < _panes.Count; i++)
            {
                if (_panes[i].Proportion > 0)
                {
                    shown.Add(i);
                    total += _panes[i].Proportion;
                }
            }

            Font font = Font;
            double y = _plot.Top;
            foreach (int paneIndex in shown)
            {
                double share = _panes.Count == 0 ? 1 : _panes[paneIndex].Proportion;
                int height = (int)(_plot.Height * share / total);
                Rectangle area = new Rectangle(_plot.Left, (int)y, _plot.Width, height);
                y += height;
                g.DrawRectangle(Pens.Gray, area);
                if (_panes.Count > 0 && _panes[paneIndex].Title.Text != null)
                    g.DrawString(_panes[paneIndex].Title.Text, font, Brushes.Black, area.Left + 2, area.Top + 2);
                for (int s = 0; s < _values.SeriesCount; s++)
                {
                    SeriesAttributes series = _series[s];
                    if (!series.Visible || _axis[(int)series.YAxis].Pane != paneIndex && _panes.Count > 0)
                        continue;
                    DrawSeries(g, s, series, area);
                }
            }
            DrawXLabels(g);
        }

        private void GetXRange(out double min, out double max)
        {
            AxisX.GetRange(0, Math.Max(_values.Points - 1, 1), out min, out max);
        }

        private void DrawSeries(Graphics g, int index, SeriesAttributes series, Rectangle area)
        {
            Axis axis = _axis[(int)series.YAxis];
            double dataMin = double.MaxValue, dataMax = double.MinValue;
            for (int p = 0; p < _values.Points; p++)
            {
                double v = _values[index, p];
                if (v >= ValueCollection.Hidden || double.IsNaN(v))
                    continue;
                dataMin = Math.Min(dataMin, v);
                dataMax = Math.Max(dataMax, v);
            }
            if (dataMin > dataMax)
                return;
            double yMin, yMax;
            axis.GetRange(dataMin, dataMax, out yMin, out yMax);

            Font font = axis.Font != null ? axis.Font : Font;
            Brush labelBrush = new SolidBrush(axis.Title.TextColor);
            if (axis.Visible)
            {
                if (axis.Label.Count > 0)
                {
                    for (int i = 0; i < axis.Label.Count; i++)
                        if (axis.Label[i] != null)
                            g.DrawString(axis.Label[i], font, Brushes.Black, 2, ToY(i * axis.LabelValue, yMin, yMax, area) - font.Height / 2);
                }
                else
                {
                    g.DrawString(yMax.ToString("G4"), font, Brushes.Black, 2, area.Top);
                    g.DrawString(yMin.ToString("G4"), font, Brushes.Black, 2, area.Bottom - font.Height);
                }
                if (axis.Title.Text != null)
                    g.DrawString(axis.Title.Text, font, labelBrush, area.Right - g.MeasureString(axis.Title.Text, font).Width - 2, area.Top + 2);
            }
            labelBrush.Dispose();

            Gallery gallery = series.HasGallery ? series.Gallery : _gallery;
            using (Pen pen = new Pen(_palette[index % _palette.Length], _lineWidth))
            {
                Region clip = g.Clip;
                g.SetClip(area);
                PointF last = PointF.Empty;
                bool hasLast = false;
                int first = Math.Max(0, (int)Math.Floor(_xMin));
                int end = Math.Min(_values.Points - 1, (int)Math.Ceiling(_xMax));
                for (int p = first; p <= end; p++)
                {
                    double v = _values[index, p];
                    if (v >= ValueCollection.Hidden || double.IsNaN(v))
                    {
                        hasLast = false;
                        continue;
                    }
                    PointF point = new PointF(ToX(p, area), ToY(v, yMin, yMax, area));
                    if (hasLast)
                    {
                        if (gallery == Gallery.Step)
                        {
                            g.DrawLine(pen, last.X, last.Y, point.X, last.Y);
                            g.DrawLine(pen, point.X, last.Y, point.X, point.Y);
                        }
                        else
                            g.DrawLine(pen, last, point);
                    }
                    last = point;
                    hasLast = true;
                }
                g.Clip = clip;
            }
        }

        private void DrawXLabels(Graphics g)
        {
            Axis axis = AxisX;
            Font font = axis.Font != null ? axis.Font : Font;
            int step = axis.Step >= 1 ? (int)axis.Step : 1;
            int first = Math.Max(0, (int)Math.Ceiling(_xMin));
            int end = Math.Min(_values.Points - 1, (int)Math.Floor(_xMax));
            float lastRight = float.MinValue;
            for (int p = first; p <= end; p++)
            {
                if (p % step != 0)
                    continue;
                string text = _legend[p] != null ? _legend[p] : p.ToString();
                float width = g.MeasureString(text, font).Width;
                float x = ToX(p, _plot) - width / 2;
                if (x < lastRight)
                    continue;
                g.DrawString(text, font, Brushes.Black, x, _plot.Bottom + 2);
                lastRight = x + width + 4;
            }
        }

        private float ToX(double point, Rectangle area)
        {
            return (float)(area.Left + (point - _xMin) * area.Width / (_xMax - _xMin));
        }

        private static float ToY(double value, double min, double max, Rectangle area)
        {
            return (float)(area.Bottom - (value - min) * area.Height / (max - min));
        }

        #endregion

        #region Mouse zoom

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (_zoom && _plot.Contains(e.Location))
                _dragStart = e.X;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_dragStart < 0)
                return;
            int from = Math.Min(_dragStart, e.X), to = Math.Max(_dragStart, e.X);
            _dragStart = -1;
            if (to - from < 4)
                return;
            double scale = (_xMax - _xMin) / _plot.Width;
            AxisX.Zoom(_xMin + (from - _plot.Left) * scale, _xMin + (to - _plot.Left) * scale);
        }

        #endregion
    }
}
