// Stand-in for SoftwareFX ChartFX: series, panes, axes and the label and value tables of the chart.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace SoftwareFX.ChartFX
{
    public class Title
    {
        private string _text;
        private Color _textColor = Color.Black;

        public string Text
        {
            get { return _text; }
            set { _text = value; }
        }

        public Color TextColor
        {
            get { return _textColor; }
            set { _textColor = value; }
        }
    }

    /// <summary>
    /// Texts by index: the point legends of the chart, or the labels of an axis. Setting an index
    /// past the end grows the table.
    /// </summary>
    public class LabelCollection
    {
        private List<string> _items = new List<string>();
        internal int Offset;

        public string this[int index]
        {
            get
            {
                index += Offset;
                return index < _items.Count ? _items[index] : null;
            }
            set
            {
                index += Offset;
                while (_items.Count <= index)
                    _items.Add(null);
                _items[index] = value;
            }
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public void Clear()
        {
            _items.Clear();
        }
    }

    /// <summary>
    /// The chart data, Value[series, point]. Writing past the end grows the table; unwritten
    /// points are hidden.
    /// </summary>
    public class ValueCollection
    {
        /// <summary>Values at or above this are not drawn.</summary>
        internal const double Hidden = 1e108;

        private List<List<double>> _series = new List<List<double>>();
        private int _points;
        internal int Offset;

        public double this[int series, int point]
        {
            get
            {
                point += Offset;
                if (series < _series.Count && point < _points)
                    return _series[series][point];
                return Hidden;
            }
            set
            {
                point += Offset;
                Resize(Math.Max(series + 1, _series.Count), Math.Max(point + 1, _points));
                _series[series][point] = value;
            }
        }

        internal int SeriesCount
        {
            get { return _series.Count; }
        }

        internal int Points
        {
            get { return _points; }
        }

        internal void Resize(int series, int points)
        {
            while (_series.Count < series)
                _series.Add(new List<double>());
            if (_series.Count > series)
                _series.RemoveRange(series, _series.Count - series);
            _points = points;
            foreach (List<double> values in _series)
            {
                while (values.Count < points)
                    values.Add(Hidden);
                if (values.Count > points)
                    values.RemoveRange(points, values.Count - points);
            }
        }

        internal void Clear()
        {
            _series.Clear();
            _points = 0;
        }
    }

    public class SeriesAttributes
    {
        private bool _visible = true;
        private string _legend;
        private YAxis _yAxis = YAxis.Main;
        private Gallery _gallery;
        private bool _gallerySet;
        private object _tag;

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; }
        }

        public string Legend
        {
            get { return _legend; }
            set { _legend = value; }
        }

        public YAxis YAxis
        {
            get { return _yAxis; }
            set { _yAxis = value; }
        }

        /// <summary>Until set, the series is drawn with the chart's gallery.</summary>
        public Gallery Gallery
        {
            get { return _gallery; }
            set { _gallery = value; _gallerySet = true; }
        }

        internal bool HasGallery
        {
            get { return _gallerySet; }
        }

        public object Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }
    }

    /// <summary>Series by index; reading an index past the end creates the series up to it.</summary>
    public class SeriesAttributesCollection : IEnumerable
    {
        private List<SeriesAttributes> _items = new List<SeriesAttributes>();

        public SeriesAttributes this[int index]
        {
            get
            {
                while (_items.Count <= index)
                    _items.Add(new SeriesAttributes());
                return _items[index];
            }
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public void Clear()
        {
            _items.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    /// <summary>
    /// A horizontal band of the plot. Panes share the height by their Proportion; a pane with
    /// Proportion 0 is not shown. A series is drawn in the pane of its Y axis.
    /// </summary>
    public class Pane
    {
        private double _proportion = 1;
        private Title _title = new Title();

        public double Proportion
        {
            get { return _proportion; }
            set { _proportion = value; }
        }

        public Title Title
        {
            get { return _title; }
        }
    }

    /// <summary>Panes by index; reading an index past the end creates the panes up to it.</summary>
    public class PaneCollection : IEnumerable
    {
        private List<Pane> _items = new List<Pane>();

        public Pane this[int index]
        {
            get
            {
                while (_items.Count <= index)
                    _items.Add(new Pane());
                return _items[index];
            }
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public void Clear()
        {
            _items.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return _items.GetEnumerator();
        }
    }

    /// <summary>
    /// An axis. Its range is the scroll view when one is set, else Min..Max when AutoScale is off,
    /// else the range of the data.
    /// </summary>
    public class Axis
    {
        private Chart _chart;
        private bool _visible = true;
        private double _min;
        private double _max;
        private double _step;
        private double _minorStep;
        private double _viewMin;
        private double _viewMax;
        private bool _autoScale = true;
        private Font _font;
        private Title _title = new Title();
        private double _pixPerUnit;
        private double _labelValue = 1;
        private LabelCollection _label = new LabelCollection();
        private bool _gridlines;
        private AxisPosition _position;
        private int _pane;

        internal Axis(Chart chart)
        {
            _chart = chart;
        }

        public bool Visible
        {
            get { return _visible; }
            set { _visible = value; }
        }

        public double Min
        {
            get { return _min; }
            set { _min = value; }
        }

        public double Max
        {
            get { return _max; }
            set { _max = value; }
        }

        /// <summary>Distance between two labels.</summary>
        public double Step
        {
            get { return _step; }
            set { _step = value; }
        }

        public double MinorStep
        {
            get { return _minorStep; }
            set { _minorStep = value; }
        }

        public bool AutoScale
        {
            get { return _autoScale; }
            set { _autoScale = value; }
        }

        public Font Font
        {
            get { return _font; }
            set { _font = value; }
        }

        public Title Title
        {
            get { return _title; }
            set { _title = value == null ? new Title() : value; }
        }

        public double PixPerUnit
        {
            get { return _pixPerUnit; }
            set { _pixPerUnit = value; }
        }

        /// <summary>Label[i] is shown at the value i * LabelValue.</summary>
        public double LabelValue
        {
            get { return _labelValue; }
            set { _labelValue = value; }
        }

        public LabelCollection Label
        {
            get { return _label; }
        }

        public bool Gridlines
        {
            get { return _gridlines; }
            set { _gridlines = value; }
        }

        public AxisPosition Position
        {
            get { return _position; }
            set { _position = value; }
        }

        public int Pane
        {
            get { return _pane; }
            set { _pane = value; }
        }

        /// <summary>Moves the scroll view so that it starts at this value, keeping its width.</summary>
        public double ScrollPosition
        {
            get { return _viewMin; }
            set
            {
                double width = _viewMax - _viewMin;
                _viewMin = value;
                _viewMax = value + width;
            }
        }

        public void SetScrollView(double min, double max)
        {
            _viewMin = min;
            _viewMax = max;
        }

        /// <summary>The visible range: the scroll view, or Min..Max when none is set.</summary>
        public void GetScrollView(out double min, out double max)
        {
            if (_viewMax > _viewMin)
            {
                min = _viewMin;
                max = _viewMax;
            }
            else
            {
                min = _min;
                max = _max;
            }
        }

        public void Zoom(double min, double max)
        {
            SetScrollView(min, max);
            _chart.Invalidate();
        }

        /// <summary>Back to automatic scaling, without scroll view.</summary>
        public void ResetScale()
        {
            _autoScale = true;
            _viewMin = _viewMax = 0;
        }

        public void AdjustScale()
        {
            _chart.Invalidate();
        }

        /// <summary>The range shown, given the range of the data drawn against this axis.</summary>
        internal void GetRange(double dataMin, double dataMax, out double min, out double max)
        {
            if (_viewMax > _viewMin)
            {
                min = _viewMin;
                max = _viewMax;
            }
            else if (!_autoScale && _max > _min)
            {
                min = _min;
                max = _max;
            }
            else
            {
                min = dataMin;
                max = dataMax > dataMin ? dataMax : dataMin + 1;
            }
        }
    }

    /// <summary>
    /// Axes by index: 0 is the main Y axis, 1 the secondary Y axis, 2 the X axis, further ones are
    /// extra Y axes. Reading an index past the end creates the axes up to it.
    /// </summary>
    public class AxisCollection
    {
        private Chart _chart;
        private List<Axis> _items = new List<Axis>();

        internal AxisCollection(Chart chart)
        {
            _chart = chart;
        }

        public Axis this[int index]
        {
            get
            {
                while (_items.Count <= index)
                    _items.Add(new Axis(_chart));
                return _items[index];
            }
        }
    }
}
