// Stand-in for the .NET Framework's System.Windows.Forms.DataVisualization charting, written for this
// project from its callers because Mono's assembly of that name is an empty shell (its ChartAreas.Add,
// Series.Add and Points.AddXY throw). Only the types and members that 004_LibExpeDataUI (ExpeDataChart,
// Graph) and 003_SplitALVAREL (DlgRegLinear) use. This file holds the chart's parts; Chart.cs paints them.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public enum SeriesChartType { Point, Line, FastLine }
    public enum AxisType { Primary, Secondary }
    public enum ChartDashStyle { Solid, Dash, Dot }
    public enum ChartHatchStyle { None, DiagonalCross }
    public enum ChartColorPalette { None }

    [Flags]
    public enum LabelAutoFitStyles { LabelsAngleStep30 = 1, LabelsAngleStep45 = 2, LabelsAngleStep90 = 4 }

    /// <summary>A list whose changes make the owning chart repaint.</summary>
    public class ChartCollection<T> : Collection<T>
    {
        private readonly Func<Chart> _chart;
        private readonly Action<T> _attach;
        internal readonly List<T> List;

        internal ChartCollection(Func<Chart> chart, Action<T> attach = null) : this(new List<T>(), chart, attach) { }

        private ChartCollection(List<T> list, Func<Chart> chart, Action<T> attach) : base(list)
        {
            List = list;
            _chart = chart;
            _attach = attach;
        }

        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); _attach?.Invoke(item); Changed(); }
        protected override void SetItem(int index, T item) { base.SetItem(index, item); _attach?.Invoke(item); Changed(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); Changed(); }
        protected override void ClearItems() { base.ClearItems(); Changed(); }
        internal void Changed() { _chart()?.Changed(); }
    }

    public class DataPoint
    {
        public DataPoint(double xValue, double yValue)
        {
            XValue = xValue;
            YValues = new[] { yValue };
        }

        public double XValue { get; set; }
        public double[] YValues { get; set; }
        public string ToolTip { get; set; } = "";
    }

    public class DataPointCollection : ChartCollection<DataPoint>
    {
        internal DataPointCollection(Func<Chart> chart) : base(chart) { }

        public void AddXY(object xValue, object yValue)
        {
            Add(new DataPoint(Convert.ToDouble(xValue), Convert.ToDouble(yValue)));
        }
    }

    public class Series
    {
        internal Chart Chart;

        public Series() : this("") { }

        public Series(string name)
        {
            Name = name;
            Points = new DataPointCollection(() => Chart);
        }

        public string Name { get; set; }
        public SeriesChartType ChartType { get; set; }
        /// <summary>Name of the chart area it is drawn in; empty means the first.</summary>
        public string ChartArea { get; set; } = "";
        /// <summary>Name of the legend it is listed in; empty means the first.</summary>
        public string Legend { get; set; } = "";
        public int YValuesPerPoint { get; set; } = 1;
        public AxisType YAxisType { get; set; }
        public ChartDashStyle BorderDashStyle { get; set; }
        public int MarkerSize { get; set; } = 5;
        public DataPointCollection Points { get; }

        public void Sort(IComparer<DataPoint> comparer)
        {
            Points.List.Sort(comparer);
            Points.Changed();
        }
    }

    public class Title
    {
        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public bool Visible { get; set; } = true;
    }

    public class Legend
    {
        public string Name { get; set; } = "";
    }

    /// <summary>A text box placed at AnchorX on AxisX; Y is in percent of the plot height from its top.</summary>
    public class TextAnnotation
    {
        public string Text { get; set; } = "";
        public Axis AxisX { get; set; }
        public double AnchorX { get; set; }
        public double Y { get; set; }
        public Color BackColor { get; set; } = Color.Transparent;
    }

    /// <summary>A band across the plot from IntervalOffset to IntervalOffset + StripWidth on its axis.</summary>
    public class StripLine
    {
        public Color BackColor { get; set; }
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
        public double StripWidth { get; set; }
        public ChartHatchStyle BackHatchStyle { get; set; }
    }

    public class CustomLabel
    {
        public double FromPosition;
        public double ToPosition;
        public string Text;
    }

    public class CustomLabelsCollection : ChartCollection<CustomLabel>
    {
        internal CustomLabelsCollection(Func<Chart> chart) : base(chart) { }

        public void Add(double fromPosition, double toPosition, string text)
        {
            Add(new CustomLabel { FromPosition = fromPosition, ToPosition = toPosition, Text = text });
        }
    }

    public class LabelStyle
    {
        public bool Enabled { get; set; } = true;
        public int Angle { get; set; }
        /// <summary>A .NET numeric format for the axis values; empty prints them rounded to the interval.</summary>
        public string Format { get; set; } = "";
        public bool TruncatedLabels { get; set; }
    }

    public class Grid
    {
        public bool Enabled { get; set; } = true;
        public Color LineColor { get; set; } = Color.Gray;
        public ChartDashStyle LineDashStyle { get; set; }
    }

    public class TickMark
    {
        public bool Enabled { get; set; } = true;
        /// <summary>0 puts the ticks at the labels' interval; otherwise at Minimum + IntervalOffset + k * Interval.</summary>
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
    }

    /// <summary>The X cursor of a chart area: a position on the axis, set from a pixel.</summary>
    public class Cursor
    {
        private readonly Axis _axis;

        internal Cursor(Axis axis) { _axis = axis; }

        public double Position { get; private set; } = double.NaN;

        /// <summary>Sets Position to the axis value at the point's X, kept within the axis range.</summary>
        public void SetCursorPixelPosition(PointF point, bool roundToBoundary)
        {
            Position = Math.Max(_axis.Minimum, Math.Min(_axis.Maximum, _axis.PixelPositionToValue(point.X)));
            _axis.Area.Chart?.Changed();
        }
    }

    public class ChartArea
    {
        internal Chart Chart;
        /// <summary>The plot rectangle in the chart's pixels, set by Chart.LayoutAreas.</summary>
        internal RectangleF PlotRect;

        public ChartArea()
        {
            AxisX = new Axis(this, true, false);
            AxisX2 = new Axis(this, true, true);
            AxisY = new Axis(this, false, false);
            AxisY2 = new Axis(this, false, true);
            CursorX = new Cursor(AxisX);
        }

        public string Name { get; set; } = "";
        public Axis AxisX { get; }
        public Axis AxisX2 { get; }
        public Axis AxisY { get; }
        public Axis AxisY2 { get; }
        public Cursor CursorX { get; }

        internal bool Holds(Series s)
        {
            return s.ChartArea == Name || (s.ChartArea == "" && Chart.ChartAreas.IndexOf(this) == 0);
        }
    }

    public class Axis
    {
        internal readonly ChartArea Area;
        internal readonly bool IsX;
        internal readonly bool IsSecondary;
        private double _minimum = double.NaN;
        private double _maximum = double.NaN;

        internal Axis(ChartArea area, bool isX, bool isSecondary)
        {
            Area = area;
            IsX = isX;
            IsSecondary = isSecondary;
            StripLines = new ChartCollection<StripLine>(() => Area.Chart);
            CustomLabels = new CustomLabelsCollection(() => Area.Chart);
        }

        /// <summary>Unset (NaN) means taken from the data of the series on this axis.</summary>
        public double Minimum { get { return double.IsNaN(_minimum) ? AutoRange()[0] : _minimum; } set { _minimum = value; } }
        public double Maximum { get { return double.IsNaN(_maximum) ? AutoRange()[1] : _maximum; } set { _maximum = value; } }
        public string Title { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public bool IsStartedFromZero { get; set; } = true;
        /// <summary>X only: true rounds the automatic range outward to the interval, false keeps it at the data.</summary>
        public bool IsMarginVisible { get; set; } = true;
        public bool IsLabelAutoFit { get; set; } = true;
        public int LabelAutoFitMaxFontSize { get; set; }
        public int LabelAutoFitMinFontSize { get; set; }
        public LabelAutoFitStyles LabelAutoFitStyle { get; set; }
        public LabelStyle LabelStyle { get; } = new LabelStyle();
        public Grid MajorGrid { get; } = new Grid();
        public TickMark MajorTickMark { get; } = new TickMark();
        public ChartCollection<StripLine> StripLines { get; }
        public CustomLabelsCollection CustomLabels { get; }

        private double[] AutoRange()
        {
            double min = double.MaxValue, max = double.MinValue;
            if (Area.Chart != null) {
                foreach (var s in Area.Chart.Series) {
                    if (!Area.Holds(s) || (!IsX && (s.YAxisType == AxisType.Secondary) != IsSecondary) || (IsX && IsSecondary))
                        continue;
                    foreach (var p in s.Points) {
                        var v = IsX ? p.XValue : p.YValues[0];
                        if (v < min) min = v;
                        if (v > max) max = v;
                    }
                }
            }
            if (min > max) return new[] { 0.0, 1.0 };
            if (min == max) return new[] { min - 1, max + 1 };
            if (IsX && !IsMarginVisible) return new[] { min, max };
            var interval = NiceInterval(max - min);
            return new[] { Math.Floor(min / interval) * interval, Math.Ceiling(max / interval) * interval };
        }

        /// <summary>1, 2 or 5 times a power of ten, giving about five steps over the span.</summary>
        internal static double NiceInterval(double span)
        {
            var raw = span / 5;
            var magnitude = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            var r = raw / magnitude;
            return (r <= 1 ? 1 : r <= 2 ? 2 : r <= 5 ? 5 : 10) * magnitude;
        }

        /// <summary>Values from Minimum + offset every interval up to Maximum; interval 0 means the automatic one.</summary>
        internal List<double> Steps(double interval, double offset)
        {
            double min = Minimum, max = Maximum;
            var result = new List<double>();
            if (!(max > min)) return result;
            if (!(interval > 0)) {
                interval = NiceInterval(max - min);
                offset = Math.Ceiling(min / interval) * interval - min;
            }
            var decimals = Math.Max(0, Math.Min(15, 1 - (int)Math.Floor(Math.Log10(interval))));
            for (var k = 0; ; k++) {
                var v = min + offset + k * interval;
                if (v > max + interval * 1e-9) break;
                result.Add(Math.Round(v, decimals));
            }
            return result;
        }

        /// <summary>Label positions and texts: the custom labels in range, else one per automatic interval.</summary>
        internal List<KeyValuePair<double, string>> Labels()
        {
            var result = new List<KeyValuePair<double, string>>();
            if (!LabelStyle.Enabled) return result;
            if (CustomLabels.Count > 0) {
                double min = Minimum, max = Maximum;
                foreach (var label in CustomLabels) {
                    var v = (label.FromPosition + label.ToPosition) / 2;
                    if (v >= min && v <= max) result.Add(new KeyValuePair<double, string>(v, label.Text));
                }
                return result;
            }
            foreach (var v in Steps(0, 0))
                result.Add(new KeyValuePair<double, string>(v, LabelStyle.Format == "" ? v.ToString() : v.ToString(LabelStyle.Format)));
            return result;
        }

        /// <summary>The pixel (X or Y in the chart) of an axis value, from the last layout.</summary>
        internal float ValueToPixelPosition(double value)
        {
            double min = Minimum, max = Maximum;
            var span = max > min ? max - min : 1;
            var r = Area.PlotRect;
            return (float)(IsX ? r.Left + (value - min) / span * r.Width : r.Bottom - (value - min) / span * r.Height);
        }

        /// <summary>The axis value at a pixel (X or Y in the chart), laying the chart out first.</summary>
        internal double PixelPositionToValue(double position)
        {
            Area.Chart?.LayoutAreas();
            double min = Minimum, max = Maximum;
            var r = Area.PlotRect;
            return IsX ? min + (position - r.Left) / r.Width * (max - min) : min + (r.Bottom - position) / r.Height * (max - min);
        }
    }
}
