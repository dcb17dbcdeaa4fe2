/*
 * Reads one channel's samples over an inclusive selection, hands them to DataAnalyzer and prints
 * the statistics in a read-only monospace text box under a menu strip. The constructor analyzes
 * the first selection at once. Each menu click builds GraphEventArgs from the current selection,
 * runs its callback, and then analyzes the same range again so the text reflects whatever the
 * command changed. A GraphCommandException from a callback is swallowed, and that refresh is
 * skipped.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using LibExpeData;

namespace LibExpeDataUI
{
    /// <summary>
    /// Shows the statistics of one channel over the graph's selection, worked out by
    /// <see cref="DataAnalyzer"/>, and a menu of the analyze commands registered with the graph.
    /// </summary>
    public class DlgAnalyze : Form
    {
        private readonly IAcquisitionData _reader;
        private readonly int _channelIndex;
        /// <summary>
        /// Inclusive selection bounds, always stored clamped by SetSelection.
        /// </summary>
        private long _cursorStart, _cursorEnd;
        private readonly MenuStrip menuStrip1 = new MenuStrip();
        private readonly TextBox txtStats = new TextBox();

        public DlgAnalyze(IAcquisitionData reader, int channelIndex, long cursorStart, long cursorEnd, string title)
        {
            _reader = reader;
            _channelIndex = channelIndex;
            Text = title;
            Size = new Size(360, 300);
            txtStats.Multiline = true;
            txtStats.ReadOnly = true;
            txtStats.Dock = DockStyle.Fill;
            txtStats.Font = new Font(FontFamily.GenericMonospace, 9f);
            Controls.Add(txtStats);
            // The text box is added before the menu strip so the strip, docked at the top, is laid
            // out first and the box fills only the space left below it.
            Controls.Add(menuStrip1);
            MainMenuStrip = menuStrip1;
            SetSelection(cursorStart, cursorEnd);
        }

        /// <summary>
        /// Adds a menu item at the dotted path (e.g. "Extract.Mean"); the callback gets the
        /// dialog's channel and selection.
        /// </summary>
        public void AddMenuItem(string name, Action<object, GraphEventArgs> callback)
        {
            var path = name.Split('.');
            // Each level of the path is looked up before it is created, so commands sharing a
            // prefix share one parent item.
            ToolStripMenuItem item = menuStrip1.FindChild(path[0]) ?? menuStrip1.CreateChild(path[0]);
            foreach (string menuName in path.Skip(1))
                item = item.FindChild(menuName) ?? item.CreateChild(menuName);
            item.Click += (s, a) =>
            {
                // Built at click time, so the arguments carry the selection as it is then.
                var args = new GraphEventArgs
                {
                    CursorStart = _cursorStart,
                    CursorEnd = _cursorEnd,
                    SelectedChannels = new[] { _reader.GetChannels()[_channelIndex].Name },
                    SelectedChannelIndices = new[] { _channelIndex },
                    Samples = _reader.ReadSampleCount()
                };
                try
                {
                    callback(this, args);
                    // Recomputes the statistics over the same bounds in case the command changed
                    // the data.
                    SetSelection(_cursorStart, _cursorEnd);
                }
                catch (GraphCommandException)
                {
                }
            };
        }

        /// <summary>
        /// Analyzes the samples from start to end (inclusive) and shows the results.
        /// </summary>
        public void SetSelection(long start, long end)
        {
            // The bounds are ordered and clamped to the recording. With 100 samples, (120, 90)
            // becomes 90..99.
            _cursorStart = Math.Max(0, Math.Min(start, end));
            _cursorEnd = Math.Min(Math.Max(start, end), (long)_reader.ReadSampleCount() - 1);
            // An end below the start leaves a length of zero, for example an empty recording where
            // the end clamps to -1. Such a case shows "No data selected".
            var data = new float[Math.Max(0, _cursorEnd - _cursorStart + 1)];
            for (long i = 0; i < data.Length; i++)
                data[i] = _reader.ReadSample(_channelIndex, _cursorStart + i);
            if (data.Length == 0)
            {
                txtStats.Text = "No data selected";
                return;
            }
            var analyzer = new DataAnalyzer(data);
            analyzer.Begin();
            while (!analyzer.Ready) System.Threading.Thread.Sleep(1);
            // MinSample and MaxSample count from the start of the slice, so the cursor start is
            // added to them before converting to a time.
            txtStats.Text = string.Join(Environment.NewLine, new[] {
                "Channel:  " + _reader.GetChannels()[_channelIndex].Name,
                "From:     " + _reader.SampleToDateTime(_cursorStart),
                "To:       " + _reader.SampleToDateTime(_cursorEnd),
                "Samples:  " + data.Length,
                "Mean:     " + analyzer.Mean,
                "Median:   " + analyzer.Median,
                "Mode:     " + analyzer.Mode,
                "Std.Dev.: " + analyzer.StdDev,
                "Min:      " + analyzer.Min + " at " + _reader.SampleToDateTime(_cursorStart + analyzer.MinSample),
                "Max:      " + analyzer.Max + " at " + _reader.SampleToDateTime(_cursorStart + analyzer.MaxSample) });
        }
    }
}
