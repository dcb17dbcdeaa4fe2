/*
 * Plots channels of acquisition data against sample index in a Windows Forms chart, loading only
 * every step-th sample and letting the user zoom, pan, shift-drag a selection and see markers and
 * colored highlight ranges. SetExpeDataFile must come first: until then the state field keeps its
 * default StateDisabled, so redraws and mouse handlers return at once. Every redraw goes through
 * UpdateChart(channels, start, end), which clamps the visible window, picks a step, rebuilds the
 * series when needed and then refills points, labels, strip lines, annotations and axis ranges.
 * Mouse handlers move a small state machine (normal, pan, selecting, zoom) and feed new windows
 * back into UpdateChart. Highlights live in a search tree keyed by sample range, with an enable
 * flag per color.
 */
using LibExpeData;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms.DataVisualization.Charting;
using System.Windows.Forms;

namespace LibExpeDataUI
{
    /// <summary>
    /// A Chart subclass whose X values are sample indices; it reports hover, view and selection
    /// changes through the three Action fields.
    /// </summary>
    public class ExpeDataChart : Chart
    {
        /// <summary>
        /// Set by SetExpeDataFile; most members read it without a null check.
        /// </summary>
        private IAcquisitionData _acquisitionData;
        /// <summary>
        /// Starts as StateDisabled, the enum's zero value, until SetExpeDataFile sets StateNormal.
        /// </summary>
        private ChartState _chartState;
        /// <summary>
        /// The visible window in samples; UpdateChart clamps it to 0..SampleCount before aligning
        /// it to the step.
        /// </summary>
        public long FocalStart { get; private set; }
        public long FocalEnd { get; private set; }
        /// <summary>
        /// The sample range already loaded into the series; -1 on both ends means nothing is loaded
        /// and forces a full reload of the window.
        /// </summary>
        private long _sampleStart;
        private long _sampleEnd;
        /// <summary>
        /// Decimation step in samples. ResetChart sets it to 0, so the next UpdateChart sees a
        /// changed step and rebuilds every series.
        /// </summary>
        private long _step;

        /// <summary>
        /// This is one less than ReadSampleCount (or 0 when there are no samples), so it is the last valid sample index and the
        /// maximum for FocalEnd.
        /// </summary>
        public uint SampleCount { get { var count = _acquisitionData.ReadSampleCount(); return count == 0 ? 0 : count-1; } }
        /// <summary>
        /// Date of sample 0, the start of the whole recording.
        /// </summary>
        public DateTime StartDate { get { return _acquisitionData.SampleToDateTime(0); } }
        public DateTime FocalStartDate { get { return _acquisitionData.SampleToDateTime(FocalStart); } }
        public DateTime FocalEndDate { get { return _acquisitionData.SampleToDateTime(FocalEnd); } }
        /// <summary>
        /// When false, UpdateMarkers draws no marker strips or labels.
        /// </summary>
        public Boolean ShowMarkers = true;
        /// <summary>
        /// While true, every UpdateChart overload returns without drawing.
        /// </summary>
        public Boolean Locked = false;

        /// <summary>
        /// Sets how coarse DetermineStep makes the step: Fine reads every sample, Coarse the most
        /// decimated.
        /// </summary>
        public enum DrawingMode
        {
            Coarse = 0,
            Medium = 1,
            Fine = 2
        };

        public DrawingMode Mode = DrawingMode.Medium;

        /// <summary>
        /// The three callbacks default to empty lambdas so they can be invoked without a null
        /// check; callers replace them.
        /// </summary>
        public Action<long> SampleHoverChange = (a) => { };
        public Action<long, long> SampleViewChange = (a, b) => { };
        public Action<long, long> SampleSelectionChange = (a, b) => { };

        /// <summary>
        /// Pixel X of the mouse at button press, updated on every pan move; the selection drag
        /// measures from it.
        /// </summary>
        private long _oldX;
        private long _selectionStart; // in samples
        private long _selectionEnd; // in samples

        private GraphFixedAxis _fixedAxes;
        private List<GraphChannel> _selectedChannels = new List<GraphChannel>();
        /// <summary>
        /// Returns a copy. UpdateChart clears _selectedChannels before looping over the list it was
        /// given, so passing the field itself would empty the list being looped over.
        /// </summary>
        private List<GraphChannel> SelectedChannels { get { return _selectedChannels.ToList(); } }
        /// <summary>
        /// Highlight ranges keyed by start and end sample, each holding a color.
        /// </summary>
        private readonly HighlightBST _highlights = new HighlightBST();

        /// <summary>
        /// Throttles MouseMove to at most one handled event every 33 ms.
        /// </summary>
        private readonly Stopwatch _moveTimer = new Stopwatch();
        /// <summary>
        /// Enable flag per highlight color; a color missing here or set to false is not drawn.
        /// </summary>
        private readonly Dictionary<Color, bool> _highlightColors = new Dictionary<Color, bool>();
        private readonly PointComparer _pointComparer = new PointComparer();

        /// <summary>
        /// Wires the mouse events to the handlers below and starts the throttle timer so the first
        /// move is handled.
        /// </summary>
        public ExpeDataChart()
        {
            MouseMove += SampleMouseMove;
            MouseLeave += SampleMouseLeave;
            MouseDoubleClick += SampleDoubleClick;
            MouseDown += SampleMouseDown;
            MouseUp += SampleMouseUp;
            MouseEnter += SampleMouseEnter;
            MouseLeave += SampleMouseLeave;
            MouseWheel += SampleMouseWheel;
            _moveTimer.Restart();
        }

        /// <summary>
        /// Resets the view to the whole recording and enables the chart, but does not draw; a later
        /// UpdateChart does.
        /// </summary>
        public void SetExpeDataFile(IAcquisitionData acquisitionData)
        {
            _acquisitionData = acquisitionData;
            _chartState = ChartState.StateNormal;
            FocalStart = 0;
            FocalEnd = SampleCount;
        }

        /// <summary>
        /// Setting the step to 0 makes the following UpdateChart rebuild all series and reload
        /// every point in the window.
        /// </summary>
        public void ResetChart()
        {
            _step = 0;
            UpdateChart();
        }

        public void UpdateChart()
        {
            UpdateChart(SelectedChannels, FocalStart, FocalEnd);
        }

        /// <summary>
        /// Draws the new window, then ResetChart redraws it again with the series rebuilt from
        /// scratch.
        /// </summary>
        public void UpdateChart(long start, long end)
        {
            UpdateChart(SelectedChannels, start, end);
            ResetChart();
        }

        /// <summary>
        /// Passing null clears any fixed axes, so the window and Y ranges follow the data again.
        /// </summary>
        internal void UpdateChart(List<GraphChannel> selectedChannels)
        {
            UpdateChart(selectedChannels, null);
        }

        /// <summary>
        /// The fixed axes stay in effect for every later redraw until an overload passes null.
        /// </summary>
        internal void UpdateChart(List<GraphChannel> selectedChannels, GraphFixedAxis axisData)
        {
            _fixedAxes = axisData;
            UpdateChart(selectedChannels, FocalStart, FocalEnd);
        }

        public void UpdateChartStart(long start)
        {
            UpdateChart(SelectedChannels, start, FocalEnd);
        }

        public void UpdateChartEnd(long end)
        {
            UpdateChart(SelectedChannels, FocalStart, end);
        }

        /// <summary>
        /// Main redraw path; all overloads and mouse handlers end here. The order of the steps
        /// matters: points must be loaded before the axis range is computed from them, and strip
        /// lines and annotations are cleared before markers and highlights add them back.
        /// </summary>
        public void UpdateChart(List<GraphChannel> selectedChannels, long start, long end)
        {
            if (_chartState == ChartState.StateDisabled || Locked)
                return;
            // A zero width would make DetermineStep divide by zero.
            if (Width == 0) return;
            var sw = new Stopwatch();
            sw.Start();

            // Fixed axes override the requested window with the samples for their start and end
            // dates.
            if (_fixedAxes != null) {
                start = _acquisitionData.DateTimeToSample(_fixedAxes.StartDate, SampleCount);
                end = _acquisitionData.DateTimeToSample(_fixedAxes.EndDate, SampleCount);
            }

            FocalStart = start < 0 ? 0 : start;
            FocalEnd = end > SampleCount ? SampleCount : end;

            var oldStep = _step;
            // The step depends on the window just clamped and on the control width.
            _step = DetermineStep(Mode);

            // Start is rounded down to a multiple of the step; end gets its remainder added. With
            // step 4, start 10 becomes 8 and end 103 becomes 106, which can lie past SampleCount.
            FocalStart = FocalStart-(FocalStart%_step);
            FocalEnd = FocalEnd+(FocalEnd%_step);

            // Series are rebuilt only when the channel set or the step changes; otherwise
            // UpdatePoints only appends the samples the window newly needs.
            if (IsChannelSelectionChanged(selectedChannels) || !(oldStep == _step)) {

                if (Series != null) {
                    Series.Clear();
                }

                _selectedChannels.Clear();

                foreach (var channel in selectedChannels) {
                    var series = new Series(channel.Name);
                    series.ChartType = SeriesChartType.FastLine;
                    series.ChartArea = ChartAreas[0].Name;
                    series.YValuesPerPoint = 3;
                    switch (channel.Axis) {
                        case Axis.Primary:
                            series.YAxisType = AxisType.Primary;
                            // Only primary-axis series are tied to the "LegendPrimary" legend;
                            // secondary ones get a dashed line instead.
                            series.Legend = "LegendPrimary";
                            series.BorderDashStyle = ChartDashStyle.Solid;
                            break;
                        case Axis.Secondary:
                            series.YAxisType = AxisType.Secondary;
                            series.BorderDashStyle = ChartDashStyle.Dash;
                            break;
                    }
                    Series.Add(series);
                    _selectedChannels.Add(channel);
                }
                // Marks nothing as loaded, so UpdatePoints reads the whole window into the new
                // series.
                _sampleStart = -1;
                _sampleEnd = -1;
            }

            UpdatePoints();
            UpdateLabels();
            ChartAreas[0].AxisX.StripLines.Clear();
            ChartAreas[0].AxisX2.StripLines.Clear();
            Annotations.Clear();
            UpdateMarkers();
            UpdateAxesRange();
            UpdateSelection();

            // Reports the final, clamped and step-aligned window.
            SampleViewChange(FocalStart, FocalEnd);
        }

        /// <summary>
        /// Returns a power of two: Fine gives 1; otherwise 2 raised to the floor of log2(window /
        /// width), with the exponent halved for Medium. Example: 8000 samples on 500 pixels gives
        /// 16 and exponent 4, so Coarse returns 16 and Medium 4. A window narrower than the control
        /// gives 1.
        /// </summary>
        private long DetermineStep(DrawingMode stepMode)
        {
            if (stepMode == DrawingMode.Fine)
            {
                return 1;
            }
            var step = (FocalEnd - FocalStart) / Width;
            long depth = 0;
            while (step > 1)
            {
                depth++;
                step = step / 2;
            }
            if (stepMode == DrawingMode.Medium)
            {
                depth = depth / 2;
            }
            depth = (long)Math.Pow(2, depth);
            if (depth < 1) depth = 1;
            return depth;
        }

        /// <summary>
        /// Channels match when counts agree and, sorted by Index, the lists hold the same objects.
        /// GraphChannel does not override Equals, so a new list of new GraphChannel objects with
        /// the same indices counts as changed.
        /// </summary>
        private bool IsChannelSelectionChanged(List<GraphChannel> selectedChannels)
        {
            var result = false;

            if (selectedChannels.Count != _selectedChannels.Count) {
                result = true;
                return result;
            }

            result = !_selectedChannels.OrderBy(s => s.Index)
                .SequenceEqual(selectedChannels.OrderBy(s => s.Index));

            return result;
        }

        /// <summary>
        /// Reads only samples not yet in the series. An empty cache loads the whole window; a
        /// window reaching left of the cache loads the gap on the left; otherwise a window reaching
        /// right of it loads the gap on the right. Only one side is filled per call, which is why
        /// SampleZoomOut clears the cache before widening both ends.
        /// </summary>
        private void UpdatePoints()
        {
            long start = -1;
            long end = -1;

            if (_sampleStart == -1 && _sampleEnd == -1) {
                start = FocalStart;
                end = FocalEnd;
                _sampleStart = FocalStart;
                _sampleEnd = FocalEnd;
            }
            else if (FocalStart < _sampleStart)
            {
                start = FocalStart;
                end = _sampleStart;
                _sampleStart = FocalStart;
            }
            else if (FocalEnd > _sampleEnd)
            {
                start = _sampleEnd;
                end = FocalEnd;
                _sampleEnd = FocalEnd;
            }

            if (!(start == -1) && !(end == -1))
            {
                // Points go at start, start+step, and so on while the next step still fits: start
                // 0, end 10, step 4 adds samples 0 and 4 only.
                for (var i = start; i+_step <= end; i += _step)
                {
                    for (var j = 0; j < _selectedChannels.Count; j++) {
                        float? value = null;

                        // With fixed axes only samples strictly between the start and end dates
                        // are read; the rest stay null and are logged instead of plotted.
                        if (_fixedAxes != null) {
                            DateTime sampleDate = _acquisitionData.SampleToDateTime(i);
                            if (_fixedAxes.StartDate.CompareTo(sampleDate) == -1 && _fixedAxes.EndDate.CompareTo(sampleDate) == 1) {
                                value = _acquisitionData.ReadSample(_selectedChannels[j].Index, i);
                            }
                        } else {
                            value = _acquisitionData.ReadSample(_selectedChannels[j].Index, i);
                        }
                        
                        // Null values and values of magnitude 1e9 or more are not plotted; each is
                        // logged with its channel name and sample.
                        if (value != null && Math.Abs(value.Value) < 1e9) {
                            Series[j].Points.AddXY(i, (decimal)value);
                        }
                        else {
                            // The channel name is looked up by the GraphChannel's Index in the
                            // acquisition channel list.
                            var chanName = _acquisitionData.GetChannels()[_selectedChannels[j].Index].Name;
                            Console.WriteLine(
                                $"Cannot process sample point: Channel: {chanName} ({i}): {value}");
                        }
                    }
                }

                // A left extension appends points with smaller X after the existing ones, so each
                // series is sorted by X to restore order.
                for (var s = 0; s < Series.Count; s++) { //Workaround to fix a bug on linear interpolation
                    Series[s].Sort(_pointComparer);
                }
            }
        }

        /// <summary>
        /// Builds the X-axis time labels. The window length in samples is compared with thresholds
        /// written in seconds to pick the format and the spacing. Example: a 3600-sample window
        /// gets a step of 900 and format "hh:mm tt".
        /// </summary>
        private void UpdateLabels()
        {
            ChartAreas[0].AxisX.CustomLabels.Clear();

            var timeFormat = GenerateTimeFormat(FocalEnd - FocalStart);
            var lastTime = "";
            var step = DetermineAxisStep((FocalEnd - FocalStart));

            // Doubles the spacing until at most 20 labels fit the window.
            while ((FocalEnd - FocalStart) / step > 20)
            {
                step *= 2;
            }

            // The first label is offset so it falls where the start time in whole seconds reaches
            // a multiple of the step: with seconds % 900 = 300, the first label sits 600 samples
            // after FocalStart. With a remainder of 0 the offset is a full step, so no label sits
            // at FocalStart itself.
            long sampleSeconds = _acquisitionData.SampleToDateTime(FocalStart).Ticks / 10000000;
            long fraction = sampleSeconds % step;
            long stepOffset = step - fraction;
            ChartAreas[0].AxisX.MajorTickMark.Interval = step;
            ChartAreas[0].AxisX.MajorTickMark.IntervalOffset = stepOffset;

            for (var i = FocalStart + stepOffset; i <= FocalEnd; i += step)
            {
                var time = _acquisitionData.SampleToDateTime(i).ToString(timeFormat);
                // Skips a label whose text matches the previous one, as happens when a coarse
                // format such as "MM/dd" repeats.
                if (time == lastTime) {
                    continue;
                }

                // Each label covers half a step on each side of its position, at least one sample.
                var offset = step / 2;
                if (offset < 1) offset = 1;

                ChartAreas[0].AxisX.CustomLabels.Add(i - offset, i + offset, time);

                lastTime = time;
            }
        }

        /// <summary>
        /// Picks a 12-hour format: seconds under 300, minutes under 14400, date and hour under
        /// 172800, and date only beyond that.
        /// </summary>
        private string GenerateTimeFormat(long duration)
        {
            if (duration < 60 * 5)
                return "hh:mm:ss tt";
            if (duration < 60 * 60 * 4)
                return "hh:mm tt";
            if (duration < 60 * 60 * 24 * 2)
                return "MM/dd hh:00 tt";
            return "MM/dd";
        }

        /// <summary>
        /// Maps the window length to a label spacing; the inline comments give the threshold each
        /// branch uses.
        /// </summary>
        private int DetermineAxisStep(long duration)
        {
            if (duration < 30) // 30s
                return 1;
            if (duration < 60 * 5) // 5m
                return 5;
            if (duration < 60 * 10) // 10m
                return 30;
            if (duration < 60 * 20) // 20m
                return 60;
            if (duration < 60 * 60 * 1) // 1h
                return 60 * 5;
            if (duration < 60 * 60 * 6) // 6h
                return 60 * 15;
            if (duration < 60 * 60 * 12) // 12h
                return 60 * 30;
            if (duration < 60 * 60 * 24 * 3) // 3d
                return 60 * 60 * 3;
            if (duration < 60 * 60 * 24 * 7) // 1w
                return 60 * 60 * 12;
            if (duration < 60 * 60 * 24 * 30)// 30d
                return 60 * 60 * 24;
            return 60 * 60 * 24 * 7;
        }

        /// <summary>
        /// Draws markers inside the window, including both ends, as silver strips one step wide. If
        /// there are Width/10 markers or more (80 or more on an 800-pixel chart), none are drawn.
        /// </summary>
        private void UpdateMarkers()
        {
            var markers = _acquisitionData.ReadMarkers().Where(marker => marker.Sample >= FocalStart && !(marker.Sample > FocalEnd)).ToArray();
            if (ShowMarkers && markers.Count() < Width/10)
            {
                foreach (var marker in markers)
                {
                    ChartAreas[0].AxisX.StripLines.Add(new StripLine
                    {
                        BackColor = Color.Silver,
                        Interval = 0,
                        IntervalOffset = marker.Sample,
                        StripWidth = _step
                    });
                    
                    // Only keys below this limit get a text label; keys up to 255 are shown as the
                    // character with that code, larger ones as their number.
                    if (marker.Key < 12800000) {
                        var text = marker.Key.ToString();
                        if (marker.Key <= byte.MaxValue) {
                            text = $"{(char) marker.Key}";
                        }
                        var annotation = new TextAnnotation() {
                            Text = text,
                            AxisX = ChartAreas[0].AxisX,
                            AnchorX = marker.Sample,
                            Y = 0,
                            BackColor = Color.Black
                        };
                        Annotations.Add(annotation);
                    }
                }
            }
        }

        /// <summary>
        /// Adds one strip line per highlight of an enabled color, then the green hatched selection
        /// strip, which only shows while a shift-drag is in progress.
        /// </summary>
        private void UpdateSelection()
        {
            // Highlights starting from the first sample up to the view's end are queried, so one that
            // starts left of the view still shows; the chart clips a strip line to its plot area.
            HighlightKey[] hlKeys = _highlights.Keys(new HighlightKey(0, 1), new HighlightKey(FocalEnd, FocalEnd + 1)).ToArray();
            foreach (var key in hlKeys) {
                var hlVal = _highlights.Get(key);

                // Skips colors never registered by AddHighlight or disabled with
                // SetHighlightEnable.
                if (!_highlightColors.ContainsKey(hlVal.Color) || !_highlightColors[hlVal.Color]) {
                    continue;
                }

                ChartAreas[0].AxisX.StripLines.Add(new StripLine {
                    BackColor = hlVal.Color,
                    Interval = 0,
                    IntervalOffset = key.Start,
                    StripWidth = key.End - key.Start
                });
            }

            if (_chartState == ChartState.StateSelecting) {
                ChartAreas[0].AxisX.StripLines.Add(new StripLine {
                    BackColor = Color.LightGreen,
                    Interval = 0,
                    IntervalOffset = _selectionStart,
                    StripWidth = _selectionEnd - _selectionStart,
                    BackHatchStyle = ChartHatchStyle.DiagonalCross
                });
            }
        }

        /// <summary>
        /// Both X axes span the focal window. The Y axes take the fixed limits if set; otherwise
        /// each is fitted to the in-window points of its series. An axis with no such points keeps
        /// its previous range.
        /// </summary>
        private void UpdateAxesRange()
        {
            ChartAreas[0].AxisX.Minimum = FocalStart;
            ChartAreas[0].AxisX.Maximum = FocalEnd;
            ChartAreas[0].AxisX2.Minimum = FocalStart;
            ChartAreas[0].AxisX2.Maximum = FocalEnd;
            if (_fixedAxes != null) {
                ChartAreas[0].AxisY.Minimum = _fixedAxes.MinPrimaryY;
                ChartAreas[0].AxisY.Maximum = _fixedAxes.MaxPrimaryY;
                ChartAreas[0].AxisY2.Minimum = _fixedAxes.MinSecondaryY;
                ChartAreas[0].AxisY2.Maximum = _fixedAxes.MaxSecondaryY;

            }
            else {
                var allPrimaryValues = new List<double>();
                var allSecondaryValues = new List<double>();
                for (var i = 0; i < Series.Count; i++) {
                    if (Series[i].YAxisType == AxisType.Primary) {
                        allPrimaryValues.AddRange(Series[i].Points.Where(point => (point.XValue >= FocalStart) && (point.XValue <= FocalEnd)).Select(point => point.YValues[0]));
                    } else if (Series[i].YAxisType == AxisType.Secondary) {
                        allSecondaryValues.AddRange(Series[i].Points.Where(point => (point.XValue >= FocalStart) && (point.XValue <= FocalEnd)).Select(point => point.YValues[0]));
                    }
                }

                if (allPrimaryValues.Count > 0) {
                    AxisRange range = AxisRange.FromValues(allPrimaryValues);
                    ChartAreas[0].AxisY.Minimum = range.Minimum;
                    ChartAreas[0].AxisY.Maximum = range.Maximum;
                }

                if (allSecondaryValues.Count > 0) {
                    AxisRange range = AxisRange.FromValues(allSecondaryValues);

                    ChartAreas[0].AxisY2.Minimum = range.Minimum;
                    ChartAreas[0].AxisY2.Maximum = range.Maximum;
                }
            }
        }

        public enum Axis {
            Primary,
            Secondary
        }

        /// <summary>
        /// Index selects the channel in the acquisition data; Axis picks the Y axis and line style.
        /// </summary>
        public class GraphChannel {
            public int Index { get; set; }
            public string Name { get; set; }
            public string Unit { get; set; }
            public Axis Axis { get; set; }
        }

        /// <summary>
        /// When set, StartDate and EndDate replace the requested window and the four values fix
        /// both Y ranges.
        /// </summary>
        public class GraphFixedAxis {
            public double MinPrimaryY { get; set; }
            public double MaxPrimaryY { get; set; }
            public double MinSecondaryY { get; set; }
            public double MaxSecondaryY { get; set; }
            public DateTime StartDate { get; set; }
            public DateTime EndDate { get; set; }
        }


        /// <summary>
        /// Throttled to about 30 events per second. In normal state it moves the chart cursor and
        /// reports the hovered sample. Pan shifts the window by the drag distance, and selecting
        /// turns the press and current pixels into samples. StateZoom has no branch, so moves are
        /// ignored until mouse up or leave.
        /// </summary>
        public void SampleMouseMove(object sender, MouseEventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;
            if (_moveTimer.ElapsedMilliseconds <= 33) // 30FPS
                return;
            _moveTimer.Restart();
            switch (_chartState)
            {
                case ChartState.StateNormal:
                    SetCursorPosition(e.X);
                    GetSampleAtCursor();
                    break;
                case ChartState.StatePan:
                    var newX = e.X;
                    // Dragging left gives a positive delta and moves the window toward later
                    // samples. Pan stops at the data's ends; on an early return _oldX is left
                    // unchanged.
                    var delta = _oldX - newX;
                    if (delta > 0 && FocalEnd > SampleCount) return;
                    if (delta < 0 && FocalStart <= 0) return;
                    // Samples per pixel: a 1000-sample window on 500 pixels moves 20 samples for a
                    // 10-pixel drag.
                    var factor = (float)(FocalEnd - FocalStart) / Width;
                    FocalStart += (long)(delta * factor);
                    FocalEnd += (long)(delta * factor);
                    UpdateChart(SelectedChannels, FocalStart, FocalEnd);
                    _oldX = newX;
                    break;
                case ChartState.StateSelecting:
                    // The cursor is used to convert pixels to samples, so it is set to the press
                    // position and then back to the current one.
                    SetCursorPosition((int)_oldX);
                    long start = GetSampleAtCursor();
                    SetCursorPosition(e.X);
                    long end = GetSampleAtCursor();

                    if (end < start) {
                        var tmp = start;
                        start = end;
                        end = tmp;
                    }

                    _selectionStart = start;
                    _selectionEnd = end;
                    UpdateChart();
                    break;
            }
        }

        /// <summary>
        /// Leaving the control ends any pan or selection without firing SampleSelectionChange, then
        /// redraws to drop the selection strip.
        /// </summary>
        public void SampleMouseLeave(object sender, EventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;
            _chartState = ChartState.StateNormal;
            Cursor = Cursors.Default;
            UpdateChart(SelectedChannels, FocalStart, FocalEnd);
        }

        public void SampleDoubleClick(object sender, MouseEventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;
            // Only a left double-click zooms in; the zoom state lasts until the following mouse up
            // resets it.
            _chartState = ChartState.StateZoom;

            switch (e.Button)
            {
                case MouseButtons.Left:
                    SampleZoomIn(e.X);
                    break;
            }
        }

        public void SampleMouseDown(object sender, MouseEventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;

            // Shift with no other modifier starts a selection; a plain left press starts panning.
            // Both remember the press pixel.
            if (e.Button == MouseButtons.Left && ModifierKeys == Keys.Shift) {
                _chartState = ChartState.StateSelecting;
                _oldX = e.X;
            } else if (e.Button == MouseButtons.Left) {
                _chartState = ChartState.StatePan;
                Cursor = Cursors.NoMoveHoriz;
                _oldX = e.X;
            }
        }

        public void SampleMouseUp(object sender, MouseEventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;

            // The selection is clamped to 0..ReadSampleCount before it is reported.
            if (_chartState == ChartState.StateSelecting) {
                if (_selectionStart < 0) _selectionStart = 0;
                if (_selectionEnd > _acquisitionData.ReadSampleCount()) _selectionEnd = _acquisitionData.ReadSampleCount();
                
                SampleSelectionChange(_selectionStart, _selectionEnd);
            }

            // Any mouse up returns to normal state and redraws, which drops the selection strip.
            _chartState = ChartState.StateNormal;
            Cursor = Cursors.Hand;
            UpdateChart(SelectedChannels, FocalStart, FocalEnd);
        }

        public void SampleMouseEnter(object sender, EventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;
            if (!Focused)
                return;
            Cursor = Cursors.Hand;
        }

        /// <summary>
        /// Wheel down zooms out around the view; wheel up zooms in at the pointer.
        /// </summary>
        public void SampleMouseWheel(object sender, MouseEventArgs e)
        {
            if (_chartState == ChartState.StateDisabled)
                return;

            if (e.Delta < 0) {
                SampleZoomOut();
            } else if (e.Delta > 0) {
                SampleZoomIn(e.X);
            }
        }

        /// <summary>
        /// Shrinks the window to 80% (at least 10 samples) and keeps the sample under the pointer
        /// at the same relative spot. Example: window 0..1000 with pointer at 250 gives factor
        /// 0.25, center 250 + 0.25*800 = 450, and new window 50..850, where 250 is still a quarter
        /// of the way in.
        /// </summary>
        public void SampleZoomIn(int x)
        {
            if (_chartState == ChartState.StateDisabled)
                return;
            SetCursorPosition(x);

            var width = (FocalEnd - FocalStart)*0.8f;
            if(width < 10) width = 10;
            var center = GetSampleAtCursor();
            var factor = (float)(center - FocalStart)/(FocalEnd - FocalStart);
            center += (long)((0.5f - factor)*width);

            if (center == -1) return;

            long start = (long)(center - width/2);
            long end = (long)(center + width/2);
            UpdateChart(SelectedChannels, start, end);
        }

        /// <summary>
        /// Widens the window by a quarter, split by where the pointer sits. Example: 200..1000 with
        /// pointer at 400 gives factor 0.25 and offset 200, so start drops by 50 and end rises by
        /// 150 to 150..1150, then both are clamped. The loaded range is cleared first because both
        /// ends grow and UpdatePoints fills only one side per call.
        /// </summary>
        public void SampleZoomOut()
        {
            if (_chartState == ChartState.StateDisabled)
                return;
            // Zooming out stops once the view already spans the full range.
            if (!(FocalEnd - FocalStart < SampleCount))
                return;
            _sampleStart = -1;
            _sampleEnd = -1;
            var center = GetSampleAtCursor();
            var factor = (float)(center - FocalStart) / (FocalEnd - FocalStart);
            var offset = (FocalEnd - FocalStart)/4;
            FocalStart -= (long) (offset*factor);
            FocalEnd += (long) (offset*(1- factor));
            if(FocalStart < 0)
                FocalStart = 0;
            if(FocalEnd > SampleCount)
                FocalEnd = SampleCount;
            UpdateChart(SelectedChannels, FocalStart, FocalEnd);
        }

        /// <summary>
        /// Snaps the chart cursor to the given pixel; a pixel outside the plot is logged and the
        /// cursor stays where it was.
        /// </summary>
        private void SetCursorPosition(int x)
        {
            try
            {
                ChartAreas[0].CursorX.SetCursorPixelPosition(new Point(x, 0), true);
            }
            catch (ArgumentException e)
            {
                Console.WriteLine(@"Could not set cursor position: " + e.Message);
            }
        }

        /// <summary>
        /// Returns the cursor's X position truncated to a sample and reports it as the hovered
        /// sample; on any failure it returns 0.
        /// </summary>
        public long GetSampleAtCursor() {
            long cursorPos = 0;
            try {
                cursorPos = (long) ChartAreas[0].CursorX.Position;
                SampleHoverChange(cursorPos);
            }
            catch {
                // ignored
            }
            return cursorPos;
        }

        /// <summary>
        /// Resets the stored selection without redrawing or firing SampleSelectionChange.
        /// </summary>
        public void ClearSelection()
        {
            _selectionStart = 0;
            _selectionEnd = 0;
        }

        /// <summary>
        /// Orders points by X value so the series draw left to right.
        /// </summary>
        private class PointComparer : IComparer<DataPoint>
        {
            public int Compare(DataPoint x, DataPoint y)
            {
                return (int)(x.XValue - y.XValue);
            }
        }

        /// <summary>
        /// Registers a new color as enabled, keeping the flag of a known one. Each same-color
        /// highlight returned for the range is deleted and the range grows to cover it, so one
        /// merged highlight remains. Example: red 10..20 and 30..40 plus red 15..35 gives one red
        /// 10..40.
        /// </summary>
        public void AddHighlight(long start, long end, Color color)
        {
            if (!_highlightColors.ContainsKey(color)) {
                _highlightColors.Add(color, true);
            }

            foreach (var toDeleteKey in _highlights.Keys(start, end, color)) {
                if (toDeleteKey.Start < start) start = toDeleteKey.Start;
                if (toDeleteKey.End > end) end = toDeleteKey.End;
                _highlights.Delete(toDeleteKey);
            }

            _highlights.Put(new HighlightKey(start, end), new HighlightValue(color));
        }

        public void RemoveHighlight(long start, long end, Color color)
        {
            // Keys compare by start only, so every same-color highlight starting up to end is looked
            // at; one reaching past start loses the part inside the range and keeps the rest.
            foreach (var key in _highlights.Keys(0, end, color)) {
                // Highlights that only touch the range at an edge are left alone. Example:
                // removing 20..30 from 10..50 leaves 10..20 and 30..50.
                if (key.End <= start || key.Start >= end) continue;
                _highlights.Delete(key);
                if (key.Start < start) _highlights.Put(new HighlightKey(key.Start, start), new HighlightValue(color));
                if (key.End > end) _highlights.Put(new HighlightKey(end, key.End), new HighlightValue(color));
            }
        }

        /// <summary>
        /// Colors never added are ignored; the new flag shows on the next redraw.
        /// </summary>
        public void SetHighlightEnable(Color c, bool state)
        {
            if (!_highlightColors.ContainsKey(c)) return;

            _highlightColors[c] = state;
        }

        /// <summary>
        /// Drops every highlight and color flag; nothing is redrawn until the next UpdateChart.
        /// </summary>
        public void ClearHighlight()
        {
            _highlights.Empty();
            _highlightColors.Clear();
        }

        /// <summary>
        /// The color's flag is removed too, so a later AddHighlight of that color starts enabled
        /// again.
        /// </summary>
        public void ClearHighlight(Color c)
        {
            // Deletion runs from the first sample to SampleCount.
            foreach (var key in _highlights.Keys(0, SampleCount, c)) {
                _highlights.Delete(key);
            }

            if (_highlightColors.ContainsKey(c))
                _highlightColors.Remove(c);
        }

        /// <summary>
        /// StateDisabled is zero, the field's default, so the chart stays inert until
        /// SetExpeDataFile; StateZoom only marks a double-click in progress.
        /// </summary>
        private enum ChartState
        {
            StateDisabled = 0,
            StateNormal = 1,
            StatePan = 2,
            StateZoom = 3,
            StateSelecting = 4
        };
    }
}
