// Stand-in for the .NET Framework's System.Windows.Forms.DataVisualization charting, written for this
// project from its callers because Mono's assembly of that name is an empty shell (its ChartAreas.Add,
// Series.Add and Points.AddXY throw). Only the types and members that 004_LibExpeDataUI (ExpeDataChart,
// Graph) and 003_SplitALVAREL (DlgRegLinear) use. This file holds the Chart control, which lays out and
// paints titles, chart areas (axes, grid, tick labels, strip lines, series, cursor, annotations) and legends.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Chart : Control, ISupportInitialize
    {
        private const float Gap = 4;
        private const float Tick = 5;
        private static readonly Color[] DefaultColors = {
            Color.RoyalBlue, Color.OrangeRed, Color.SeaGreen, Color.DarkOrange, Color.MediumPurple, Color.Brown
        };

        private bool _repaintPending;

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer |
                     ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            BackColor = Color.White;
            ChartAreas = new ChartCollection<ChartArea>(() => this, a => a.Chart = this);
            Series = new ChartCollection<Series>(() => this, s => s.Chart = this);
            Titles = new ChartCollection<Title>(() => this);
            Legends = new ChartCollection<Legend>(() => this);
            Annotations = new ChartCollection<TextAnnotation>(() => this);
        }

        public ChartCollection<ChartArea> ChartAreas { get; }
        public ChartCollection<Series> Series { get; }
        public ChartCollection<Title> Titles { get; }
        public ChartCollection<Legend> Legends { get; }
        public ChartCollection<TextAnnotation> Annotations { get; }
        /// <summary>
        /// Stored but never read by this stub. The library picks series colours from this palette,
        /// while here SeriesColor uses only PaletteCustomColors or the fixed list.
        /// </summary>
        public ChartColorPalette Palette { get; set; }
        /// <summary>Series colours in order; empty uses a built-in list.</summary>
        public Color[] PaletteCustomColors { get; set; } = new Color[0];

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }

        /// <summary>Asks for one repaint, however many parts change before it happens.</summary>
        internal void Changed()
        {
            if (_repaintPending || !IsHandleCreated) return;
            _repaintPending = true;
            Invalidate();
        }

        /// <summary>
        /// Colours a series by its position in Series, cycling through the list. A colour set on
        /// the series itself is not read here, unlike the library.
        /// </summary>
        private Color SeriesColor(Series s)
        {
            var colors = PaletteCustomColors != null && PaletteCustomColors.Length > 0 ? PaletteCustomColors : DefaultColors;
            return colors[Series.IndexOf(s) % colors.Length];
        }

        private static DashStyle Dash(ChartDashStyle style)
        {
            return style == ChartDashStyle.Dash ? DashStyle.Dash : style == ChartDashStyle.Dot ? DashStyle.Dot : DashStyle.Solid;
        }

        private static SizeF Measure(string text, Font font)
        {
            return TextRenderer.MeasureText(text, font);
        }

        private static void DrawText(Graphics g, string text, Font font, PointF at, Color color)
        {
            using (var brush = new SolidBrush(color))
                g.DrawString(text, font, brush, at);
        }

        private List<Series> LegendEntries(Legend legend)
        {
            return Series.Where(s => s.Legend == legend.Name || (s.Legend == "" && Legends.IndexOf(legend) == 0)).ToList();
        }

        private float LegendWidth()
        {
            var names = Legends.SelectMany(LegendEntries).Select(s => Measure(s.Name, Font).Width).ToList();
            return names.Count == 0 ? 0 : names.Max() + 40;
        }

        private float TitlesHeight()
        {
            return Titles.Count(t => t.Visible) * (Font.Height + Gap);
        }

        private static bool UsesY2(ChartArea area)
        {
            return area.Chart.Series.Any(s => area.Holds(s) && s.YAxisType == AxisType.Secondary);
        }

        private float LabelsWidth(Axis axis)
        {
            var widths = axis.Labels().Select(l => Measure(l.Value, Font).Width).ToList();
            return widths.Count == 0 ? 0 : widths.Max();
        }

        private float XLabelsHeight(Axis axis)
        {
            var angle = axis.LabelStyle.Angle * Math.PI / 180;
            var sizes = axis.Labels().Select(l => Measure(l.Value, Font)).ToList();
            if (sizes.Count == 0) return 0;
            return sizes.Max(s => (float)(Math.Abs(s.Width * Math.Sin(angle)) + Math.Abs(s.Height * Math.Cos(angle))));
        }

        /// <summary>Sets each chart area's plot rectangle: the areas share, one above the other, the
        /// space below the titles and left of the legends; each leaves room for its axes' labels.</summary>
        internal void LayoutAreas()
        {
            var top = Gap + TitlesHeight();
            var right = ClientSize.Width - Gap - LegendWidth();
            var height = (ClientSize.Height - Gap - top) / Math.Max(1, ChartAreas.Count);
            for (var i = 0; i < ChartAreas.Count; i++) {
                var area = ChartAreas[i];
                var y2 = UsesY2(area);
                var left = Gap + LabelsWidth(area.AxisY) + Tick + Gap;
                var rightMargin = y2 ? Tick + Gap + LabelsWidth(area.AxisY2) + Gap : 2 * Gap;
                var bottom = Tick + Gap + XLabelsHeight(area.AxisX) + (area.AxisX.Title != "" ? Font.Height + Gap : 0) + Gap;
                var areaTop = top + i * height + Font.Height / 2f + Gap;
                area.PlotRect = new RectangleF(left, areaTop, Math.Max(1, right - rightMargin - left),
                    Math.Max(1, top + (i + 1) * height - bottom - areaTop));
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            _repaintPending = false;
            var g = e.Graphics;
            LayoutAreas();

            var y = Gap;
            foreach (var title in Titles.Where(t => t.Visible)) {
                var size = Measure(title.Text, Font);
                DrawText(g, title.Text, Font, new Point((int)((ClientSize.Width - size.Width) / 2), (int)y), ForeColor);
                y += Font.Height + Gap;
            }
            foreach (var area in ChartAreas)
                PaintArea(g, area);
            PaintLegends(g, y);
        }

        private void PaintArea(Graphics g, ChartArea area)
        {
            var plot = area.PlotRect;
            var y2 = UsesY2(area);
            var axes = y2 ? new[] { area.AxisX, area.AxisY, area.AxisY2 } : new[] { area.AxisX, area.AxisY };

            // Strip lines of the X axes, under everything else.
            foreach (var axis in new[] { area.AxisX, area.AxisX2 }) {
                // Only the strip lines of the two X axes are painted. The library also draws strip
                // lines set on Y axes, which this stub ignores.
                foreach (var strip in axis.StripLines) {
                    var x1 = axis.ValueToPixelPosition(strip.IntervalOffset);
                    var x2 = axis.ValueToPixelPosition(strip.IntervalOffset + strip.StripWidth);
                    var band = RectangleF.Intersect(RectangleF.FromLTRB(Math.Min(x1, x2), plot.Top, Math.Max(Math.Max(x1, x2), Math.Min(x1, x2) + 1), plot.Bottom), plot);
                    if (band.Width <= 0) continue;
                    using (Brush brush = strip.BackHatchStyle == ChartHatchStyle.DiagonalCross
                               ? (Brush)new HatchBrush(HatchStyle.DiagonalCross, Color.DimGray, strip.BackColor)
                               : new SolidBrush(strip.BackColor))
                        g.FillRectangle(brush, band);
                }
            }

            // Grid lines.
            foreach (var axis in axes.Where(a => a.MajorGrid.Enabled)) {
                using (var pen = new Pen(axis.MajorGrid.LineColor) { DashStyle = Dash(axis.MajorGrid.LineDashStyle) }) {
                    foreach (var v in axis.Steps(0, 0)) {
                        var p = axis.ValueToPixelPosition(v);
                        if (axis.IsX) g.DrawLine(pen, p, plot.Top, p, plot.Bottom);
                        else g.DrawLine(pen, plot.Left, p, plot.Right, p);
                    }
                }
            }

            // Series, clipped to the plot.
            var clip = g.Clip;
            g.SetClip(plot);
            g.SmoothingMode = SmoothingMode.AntiAlias;
            foreach (var s in Series.Where(area.Holds))
                PaintSeries(g, area, s);
            g.SmoothingMode = SmoothingMode.Default;

            // Cursor line.
            var cursor = area.CursorX.Position;
            if (!double.IsNaN(cursor)) {
                var x = area.AxisX.ValueToPixelPosition(cursor);
                g.DrawLine(Pens.Red, x, plot.Top, x, plot.Bottom);
            }
            g.Clip = clip;

            g.DrawRectangle(Pens.Black, plot.X, plot.Y, plot.Width, plot.Height);

            // Ticks and labels.
            foreach (var axis in axes) {
                if (axis.MajorTickMark.Enabled) {
                    foreach (var v in axis.Steps(axis.MajorTickMark.Interval, axis.MajorTickMark.IntervalOffset)) {
                        var p = axis.ValueToPixelPosition(v);
                        if (axis.IsX) g.DrawLine(Pens.Black, p, plot.Bottom, p, plot.Bottom + Tick);
                        else if (axis.IsSecondary) g.DrawLine(Pens.Black, plot.Right, p, plot.Right + Tick, p);
                        else g.DrawLine(Pens.Black, plot.Left - Tick, p, plot.Left, p);
                    }
                }
                foreach (var label in axis.Labels())
                    PaintLabel(g, axis, plot, label.Key, label.Value);
            }
            if (area.AxisX.Title != "") {
                var size = Measure(area.AxisX.Title, Font);
                DrawText(g, area.AxisX.Title, Font,
                    new Point((int)(plot.Left + (plot.Width - size.Width) / 2), (int)(plot.Bottom + Tick + Gap + XLabelsHeight(area.AxisX) + Gap)), ForeColor);
            }

            foreach (var note in Annotations.Where(a => a.AxisX != null && a.AxisX.Area == area)) {
                var x = note.AxisX.ValueToPixelPosition(note.AnchorX);
                if (x < plot.Left || x > plot.Right) continue;
                var size = Measure(note.Text, Font);
                var box = new RectangleF(x - size.Width / 2, plot.Top + (float)note.Y / 100 * plot.Height, size.Width, size.Height);
                using (var brush = new SolidBrush(note.BackColor))
                    g.FillRectangle(brush, box);
                DrawText(g, note.Text, Font, Point.Round(box.Location), note.BackColor.GetBrightness() < 0.5 ? Color.White : Color.Black);
            }
        }

        private void PaintLabel(Graphics g, Axis axis, RectangleF plot, double value, string text)
        {
            var p = axis.ValueToPixelPosition(value);
            var size = Measure(text, Font);
            using (var brush = new SolidBrush(ForeColor)) {
                if (!axis.IsX) {
                    var x = axis.IsSecondary ? plot.Right + Tick + Gap : plot.Left - Tick - Gap - size.Width;
                    g.DrawString(text, Font, brush, x, p - size.Height / 2);
                    return;
                }
                var angle = axis.LabelStyle.Angle;
                if (angle == 0) {
                    g.DrawString(text, Font, brush, p - size.Width / 2, plot.Bottom + Tick + Gap);
                    return;
                }
                // A turned label ends (negative angle) or starts (positive angle) at its tick.
                var state = g.Save();
                g.TranslateTransform(p, plot.Bottom + Tick + Gap);
                g.RotateTransform(angle);
                using (var format = new StringFormat { Alignment = angle < 0 ? StringAlignment.Far : StringAlignment.Near, LineAlignment = StringAlignment.Center })
                    g.DrawString(text, Font, brush, 0, 0, format);
                g.Restore(state);
            }
        }

        private void PaintSeries(Graphics g, ChartArea area, Series s)
        {
            var ax = area.AxisX;
            var ay = s.YAxisType == AxisType.Secondary ? area.AxisY2 : area.AxisY;
            double min = ax.Minimum, max = ax.Maximum;
            var points = s.Points.List;
            var color = SeriesColor(s);

            if (s.ChartType == SeriesChartType.Point) {
                using (var brush = new SolidBrush(color)) {
                    float r = s.MarkerSize;
                    foreach (var p in points.Where(p => p.XValue >= min && p.XValue <= max))
                        g.FillEllipse(brush, ax.ValueToPixelPosition(p.XValue) - r / 2, ay.ValueToPixelPosition(p.YValues[0]) - r / 2, r, r);
                }
                return;
            }

            // Lines: runs of points in the X range, each with its neighbours so lines reach the edges.
            Func<int, bool> inRange = i => i >= 0 && i < points.Count && points[i].XValue >= min && points[i].XValue <= max;
            using (var pen = new Pen(color) { DashStyle = Dash(s.BorderDashStyle) }) {
                var run = new List<PointF>();
                for (var i = 0; i <= points.Count; i++) {
                    if (i < points.Count && (inRange(i - 1) || inRange(i) || inRange(i + 1))) {
                        run.Add(new PointF(ax.ValueToPixelPosition(points[i].XValue), ay.ValueToPixelPosition(points[i].YValues[0])));
                        continue;
                    }
                    if (run.Count > 1) g.DrawLines(pen, run.ToArray());
                    run.Clear();
                }
            }
        }

        private void PaintLegends(Graphics g, float top)
        {
            var width = LegendWidth();
            foreach (var legend in Legends) {
                var entries = LegendEntries(legend);
                if (entries.Count == 0) continue;
                var row = Font.Height + 2;
                var box = new RectangleF(ClientSize.Width - Gap - width, top, width - Gap, entries.Count * row + 2 * Gap);
                g.FillRectangle(Brushes.White, box);
                g.DrawRectangle(Pens.Gray, box.X, box.Y, box.Width, box.Height);
                var y = box.Top + Gap;
                foreach (var s in entries) {
                    var mid = y + row / 2f;
                    using (var pen = new Pen(SeriesColor(s), 2) { DashStyle = Dash(s.BorderDashStyle) }) {
                        if (s.ChartType == SeriesChartType.Point) g.FillEllipse(pen.Brush, box.Left + Gap + 8, mid - 3, 6, 6);
                        else g.DrawLine(pen, box.Left + Gap, mid, box.Left + Gap + 22, mid);
                    }
                    DrawText(g, s.Name, Font, new Point((int)(box.Left + Gap + 28), (int)y), ForeColor);
                    y += row;
                }
                top = box.Bottom + Gap;
            }
        }
    }
}
