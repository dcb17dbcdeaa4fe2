/*
 * Shows the channels of an acquisition reader in a list and plots the chosen ones on a chart
 * control, reacting to the chart's hover, view and drag-selection events. The _selectedChannels
 * list is the shared state that says what is plotted. The channel list, the two axis lists and the
 * multichannel toggle rebuild it, and SetChartLegend then redraws the chart on the UI thread. What
 * a drag on the chart does depends on _chartMode: it moves the cursor range and opens the analysis
 * dialog, adds or removes a highlight, or zooms. Each drag raises OnSelectionChange. Host code can
 * add menu items and analysis items, and their callbacks get the same state snapshot from
 * GenerateGraphEventArgs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Forms;

using LibExpeData;

namespace LibExpeDataUI
{
  public class Graph : Form
  {
    /// <summary>
    /// Chooses what a drag on the chart does; SelectMode sets it and
    /// chartData_SampleSelectionChange switches on it. It starts as Select, matching the item the
    /// designer checks.
    /// </summary>
    enum ChartMode { Highlight, Select, Zoom };
    /// <summary>
    /// Both events start with an empty handler, so they can be raised without a null check even
    /// when nobody has subscribed.
    /// </summary>
    public event Action<object, GraphEventArgs> OnChannelChange = (s, a) => { };
    public event Action<object, GraphEventArgs> OnSelectionChange = (s, a) => { };

    /// <summary>
    /// Cursor range in samples. It starts as the whole recording (0 to ReadSampleCount) and only
    /// SetCursor changes it. It feeds the analysis dialog and every GraphEventArgs.
    /// </summary>
    private long _cursorStart;
    private long _cursorEnd;
    private IAcquisitionData _reader;
    /// <summary>
    /// Channels currently plotted, looked up everywhere by Name. The add paths check the name
    /// first, so a channel appears at most once. Initialize puts the reader's first channel here.
    /// </summary>
    private List<ExpeDataChart.GraphChannel> _selectedChannels;
    /// <summary>
    /// Null means the axes are not fixed. It is set or cleared only by the Fixed Axes dialog and
    /// reaches the chart through SetChartLegend.
    /// </summary>
    private ExpeDataChart.GraphFixedAxis _axisFilter;
    /// <summary>
    /// Channel whose value the status bar shows on hover. It is taken from _selectedChannels by
    /// name, so it has to be a plotted channel.
    /// </summary>
    private ExpeDataChart.GraphChannel _activeChannel;
    /// <summary>
    /// At most one analysis dialog is kept. ShowDlgAnalyze disposes the old one before making a new
    /// one.
    /// </summary>
    private DlgAnalyze _dlgAnalyze;
    /// <summary>
    /// Analysis menu entries, keyed by menu name, copied into each newly created analysis dialog.
    /// </summary>
    private Dictionary<string, Action<object, GraphEventArgs>> _analyzeMenuItems;

    #region Constructors
    /// <summary>
    /// The reader is stored before Initialize, which reads the channel list and sample count from
    /// it.
    /// </summary>
    public Graph(IAcquisitionData reader)
    {
      this._reader = reader;
      Initialize();
      _analyzeMenuItems = new Dictionary<string, Action<object, GraphEventArgs>>();
    }
    #endregion

    #region Setup
    /// <summary>
    /// Order matters here. The chart needs the reader before channels are listed. The selected list
    /// must hold channel 0 before SetActiveChannel looks it up. The list highlights the plotted channel; setting it
    /// before the handle exists is ignored by the handler's IsHandleCreated check.
    /// </summary>
    private void Initialize()
    {
      InitializeComponent();
      chartData.SampleHoverChange += new Action<long>(UpdateSampleHover);
      chartData.SampleViewChange += new Action<long, long>(UpdateSampleView);
      chartData.SampleSelectionChange += new Action<long, long>(chartData_SampleSelectionChange);
      chartData.SetExpeDataFile(_reader);

      // Deferred query in the reader's channel order. Each FirstOrDefault below re-runs it and
      // yields the first channel's name, which matches Index = 0.
      IEnumerable<string> channels = _reader.GetChannels().Select(a => a.Name);
      // The list is shown in NormalizeChannel order, so its first row need not be the channel
      // plotted by default.
      SetChannelList(_reader.GetChannels().OrderBy(a => NormalizeChannel(a.Name)));
      chartData.Titles[0].Text = channels.FirstOrDefault();

      this._selectedChannels = new List<ExpeDataChart.GraphChannel>();
      this._selectedChannels.Add(new ExpeDataChart.GraphChannel() { Index = 0, Name = channels.FirstOrDefault(), Unit = "", Axis = ExpeDataChart.Axis.Primary });
      SetActiveChannel(channels.FirstOrDefault());
      listChannels.SelectedItem = channels.FirstOrDefault();
      // Plots the default channel over the whole range, from sample 0 to the chart's sample count.
      chartData.UpdateChart(_selectedChannels, 0, chartData.SampleCount);

      // Start with the cursor covering the entire recording, so an analysis opened before any drag
      // sees all samples.
      _cursorStart = 0;
      _cursorEnd = _reader.ReadSampleCount();
    }

    /// <summary>
    /// The View menu check mark is the only record of the mode.
    /// multichannelModeToolStripMenuItem_Click and SetChannel change it.
    /// </summary>
    private bool InMultichannelMode()
    {
      return multichannelModeToolStripMenuItem.Checked;
    }
    #endregion

    #region External Methods
    /// <summary>
    /// Display names are taken in the order given, so the caller's ordering decides the list order.
    /// </summary>
    private void SetChannelList(IEnumerable<Channel> channels)
    {
      SetChannelList(channels.Select(x => x.Name));
    }

    /// <summary>
    /// Clearing and refilling the list drops the current list selection.
    /// </summary>
    private void SetChannelList(IEnumerable<string> channels)
    {
      listChannels.Items.Clear();
      foreach (string channel in channels)
      {
        listChannels.Items.Add(channel);
      }
    }

    /// <summary>
    /// Safe to call from any thread, because the work is queued with BeginInvoke. BeginInvoke
    /// throws InvalidOperationException while the window handle does not exist, and that is logged
    /// and ignored.
    /// </summary>
    public void SetChartLegend()
    {
      try
      {
        System.Windows.Forms.MethodInvoker del = new System.Windows.Forms.MethodInvoker(() =>
        {
          // Aggregate throws on an empty sequence, so an empty selection returns before the title
          // is built.
          if (_selectedChannels.Count == 0) return;
          // Joins the names with " | ". For example ["A", "B", "C"] gives "A | B | C".
          string chanstring = _selectedChannels.Select(s => s.Name).Aggregate((a, b) => string.Format("{0} | {1}", a, b));
          chartData.Titles[0].Text = chanstring;
          // Redraws with the current axis filter; a null filter leaves the axes unfixed.
          chartData.UpdateChart(_selectedChannels, _axisFilter);
        });
        BeginInvoke(del);
      }
      catch (InvalidOperationException e)
      {
        Debug.WriteLine(e.Message);
      }
    }

    /// <summary>
    /// Call this after the data has grown. The UI work runs on the UI thread through BeginInvoke,
    /// and an InvalidOperationException from a missing handle is dropped silently.
    /// </summary>
    public void UpdateGraph()
    {
      try
      {
        System.Windows.Forms.MethodInvoker del = new System.Windows.Forms.MethodInvoker(() =>
        {
          // Follow new data only when the view already ends at the last sample, or has no end.
          // With SampleCount 1000, FocalEnd 999 passes (999 >= 999) and the view end moves to the
          // new count. FocalEnd 500 leaves the view where it is.
          if (chartData.FocalEnd >= chartData.SampleCount - 1 || chartData.FocalEnd <= 0)
          {
            chartData.UpdateChartEnd(chartData.SampleCount);
          }
          txtSampleCount.Text = chartData.SampleCount.ToString() + " samples.";
          chartData.ResetChart();
        });
        this.BeginInvoke(del);
      }
      catch (InvalidOperationException)
      {
      }
    }
    #endregion

    #region Event Handlers
    /// <summary>
    /// The sample number is always shown. Value and time are shown only for 0 &lt; sample &lt;
    /// SampleCount and only when some channel is plotted; sample 0 itself is excluded.
    /// </summary>
    private void UpdateSampleHover(long sample)
    {
      txtSampleNumber.Text = sample.ToString();
      if (sample > 0 && sample < chartData.SampleCount && _selectedChannels.Count != 0)
      {
        // Reads from the active channel, which can differ from the first plotted one in
        // multichannel mode.
        txtSampleValue.Text = _reader.ReadSample(_activeChannel.Index, sample).ToString();
        txtSampleTime.Text = _reader.SampleToDateTime(sample).ToString();
      }
    }

    /// <summary>
    /// Moves the scroll thumb over its background bar in proportion to the visible range.
    /// </summary>
    private void UpdateSampleView(long start, long end)
    {
      // Example: bar at X 13, width 797, 10000 samples, view 2500–5000. X = 13 + 797 × 0.25 = 212
      // and width = 797 × 0.25 = 199. The float cast keeps the ratio from truncating to 0.
      picSampleFg.Location = new Point((int)(picSampleBg.Location.X + (picSampleBg.Width * (start / (float)chartData.SampleCount))), picSampleFg.Location.Y);
      int width = (int)(picSampleBg.Width * ((end - start) / (float)chartData.SampleCount));
      // Keeps the thumb at least 5 px wide, so a deep zoom stays visible and clickable.
      if (width < 5) width = 5;
      picSampleFg.Width = width;
    }

    /// <summary>
    /// The View menu item and the chart's context item share this handler. The state is flipped on
    /// the View item and copied to the other, so both always agree whichever was clicked.
    /// </summary>
    private void ToggleMarkers(object sender, EventArgs e)
    {
      showMarkersToolStripMenuItem.Checked = !showMarkersToolStripMenuItem.Checked;
      showMarkersToolStripMenuItem1.Checked = showMarkersToolStripMenuItem.Checked;
      chartData.ShowMarkers = showMarkersToolStripMenuItem.Checked;
      chartData.UpdateChart();
    }

    /// <summary>
    /// Makes the six color items act as radio buttons and sets the color for new highlights. Text
    /// outside the six names leaves the color unchanged. ToggleHighlight and ClearHighlightColor
    /// repeat the same name-to-color mapping and pass the color to the chart, so all three must
    /// stay in step.
    /// </summary>
    private void ChangeHighlight(object sender, EventArgs e)
    {
      highlightColorRed.Checked = false;
      highlightColorBlue.Checked = false;
      highlightColorGreen.Checked = false;
      highlightColorYellow.Checked = false;
      highlightColorOrange.Checked = false;
      highlightColorPurple.Checked = false;

      (sender as ToolStripMenuItem).Checked = true;
      switch ((sender as ToolStripMenuItem).Text)
      {
        case "Red":
          _highlightColor = Color.LightCoral;
          break;
        case "Blue":
          _highlightColor = Color.LightBlue;
          break;
        case "Green":
          _highlightColor = Color.LightGreen;
          break;
        case "Yellow":
          _highlightColor = Color.Yellow;
          break;
        case "Orange":
          _highlightColor = Color.Orange;
          break;
        case "Purple":
          _highlightColor = Color.MediumPurple;
          break;
      }
    }

    /// <summary>
    /// These items use CheckOnClick, so Checked already holds the new state when Click runs. That
    /// state is passed straight to the chart for the color.
    /// </summary>
    private void ToggleHighlight(object sender, EventArgs e)
    {
      Color color;
      switch ((sender as ToolStripMenuItem).Text)
      {
        case "Red":
          color = Color.LightCoral;
          break;
        case "Blue":
          color = Color.LightBlue;
          break;
        case "Green":
          color = Color.LightGreen;
          break;
        case "Yellow":
          color = Color.Yellow;
          break;
        case "Orange":
          color = Color.Orange;
          break;
        case "Purple":
          color = Color.MediumPurple;
          break;
        default:
          // Only the six color names are accepted; any other item text wired here throws.
          throw new Exception("Unknown color!");
      }
      chartData.SetHighlightEnable(color, (sender as ToolStripMenuItem).Checked);
      chartData.UpdateChart();
    }

    /// <summary>
    /// Removes every highlight of the named color, then redraws.
    /// </summary>
    private void ClearHighlightColor(object sender, EventArgs e)
    {
      Color color;
      switch ((sender as ToolStripMenuItem).Text)
      {
        case "Red":
          color = Color.LightCoral;
          break;
        case "Blue":
          color = Color.LightBlue;
          break;
        case "Green":
          color = Color.LightGreen;
          break;
        case "Yellow":
          color = Color.Yellow;
          break;
        case "Orange":
          color = Color.Orange;
          break;
        case "Purple":
          color = Color.MediumPurple;
          break;
        default:
          throw new Exception("Unknown color!");
      }
      chartData.ClearHighlight(color);
      chartData.UpdateChart();
    }

    private void ClearAllHighlights(object sender, EventArgs e)
    {
      chartData.ClearHighlight();
      chartData.UpdateChart();
    }

    /// <summary>
    /// Unchecks all three mode items and checks the one clicked, keeping the menu in step with
    /// _chartMode.
    /// </summary>
    private void SelectMode(object sender, EventArgs e)
    {
      highlightToolStripMenuItem.Checked = false;
      zoomToolStripMenuItem.Checked = false;
      selectToolStripMenuItem.Checked = false;
      switch ((sender as ToolStripMenuItem).Text)
      {
        case "Highlight":
          _chartMode = ChartMode.Highlight;
          highlightToolStripMenuItem.Checked = true;
          break;
        case "Select":
          _chartMode = ChartMode.Select;
          selectToolStripMenuItem.Checked = true;
          break;
        case "Zoom":
          _chartMode = ChartMode.Zoom;
          zoomToolStripMenuItem.Checked = true;
          break;
      }
    }

    private void closeToolStripMenuItem_Click(object sender, EventArgs e)
    {
      this.Close();
    }

    /// <summary>
    /// Handles the chart's drag. The chart's own selection is cleared first, and the range is then
    /// used according to the mode.
    /// </summary>
    private void chartData_SampleSelectionChange(long sampleStart, long sampleEnd)
    {
      this.chartData.ClearSelection();
      switch (_chartMode)
      {
        case ChartMode.Select:
          SetCursor(sampleStart, sampleEnd);
          ShowDlgAnalyze();
          break;
        case ChartMode.Highlight:
          // Only Alt alone removes; Alt with Shift or Ctrl does not equal Keys.Alt and adds
          // instead.
          if (ModifierKeys == Keys.Alt) chartData.RemoveHighlight(sampleStart, sampleEnd, _highlightColor);
          else chartData.AddHighlight(sampleStart, sampleEnd, _highlightColor);
          break;
        case ChartMode.Zoom:
          chartData.UpdateChart(this._selectedChannels, sampleStart, sampleEnd);
          break;
      }
      // Raised in every mode. In Highlight and Zoom modes the cursor range in the args is
      // unchanged.
      OnSelectionChange(this, GenerateGraphEventArgs());
    }

    /// <summary>
    /// The cursor is drawn as a light gray highlight. All light gray is cleared first so only one
    /// cursor band exists. The six user colors never use light gray, so user highlights survive.
    /// </summary>
    private void SetCursor(long start, long end)
    {
      _cursorStart = start;
      _cursorEnd = end;

      chartData.ClearHighlight(Color.LightGray);
      chartData.AddHighlight(_cursorStart, _cursorEnd, Color.LightGray);
    }
    /// <summary>
    /// The defaults match the items the designer checks: Yellow and Select.
    /// </summary>
    private Color _highlightColor = Color.Yellow;
    private ChartMode _chartMode = ChartMode.Select;


    /// <summary>
    /// Replaces any open dialog instead of reusing it. The old one is disposed even when the
    /// selection is empty, so then no dialog remains.
    /// </summary>
    private void ShowDlgAnalyze()
    {
      if (_dlgAnalyze != null && !_dlgAnalyze.IsDisposed) 
      {
        _dlgAnalyze.Dispose();
      }
      // Uses the first selected channel. With an empty selection list no dialog is shown.
      if (this._selectedChannels.Count == 0) return;
      // The dialog gets the first plotted channel's index, the cursor range and the chart title,
      // which lists all plotted names.
      _dlgAnalyze = new DlgAnalyze(_reader, this._selectedChannels[0].Index, _cursorStart, _cursorEnd, 
        this.chartData.Titles[0].Text);
      // Registered entries are added before Show so they appear in the new dialog.
      foreach (KeyValuePair<string, Action<object, GraphEventArgs>> item in _analyzeMenuItems)
      {
        _dlgAnalyze.AddMenuItem(item.Key, item.Value);
      }
      _dlgAnalyze.Show();
    }
    #endregion
    #region Selection Chart
    /// <summary>
    /// Rebuilds the plot from the list selection. In single mode both axis lists are empty, so
    /// everything is removed and the clicked channel added. For example, clicking B while A is
    /// plotted leaves only B.
    /// </summary>
    private void listChannels_SelectedIndexChanged(object sender, EventArgs e)
    {
      // Initialize sets the selection before the handle exists, and this check ignores that first
      // change.
      if (!IsHandleCreated) return;
      if (listChannels.SelectedIndex == -1) return;

      // Clears the axis-list selections so that only one list has a selection. Their handlers
      // return at -1, so this does not loop back.
      lbPrimaryChart.SelectedIndex = -1;
      lbSecondaryChart.SelectedIndex = -1;

      if (multichannelModeToolStripMenuItem.Checked)
      {
        // When both axis lists hold channels, the plot is controlled by them and a list click
        // changes nothing.
        if (lbPrimaryChart.Items.Count != 0 && lbSecondaryChart.Items.Count != 0)
        {
          return;
        }
      }

      RemoveUnselectedChannels();
      UpdateSelectedChannels();

      SetChartLegend();

      string SelectedChannel = (sender as System.Windows.Forms.ListBox).SelectedItem != null ? (sender as System.Windows.Forms.ListBox).SelectedItem.ToString() : string.Empty;
      SetActiveChannel(SelectedChannel);

      OnChannelChange(this, GenerateGraphEventArgs());

      // An open analysis dialog is rebuilt so it follows the new first channel.
      if (_dlgAnalyze != null && !_dlgAnalyze.IsDisposed)
      {
        ShowDlgAnalyze();
      }
    }

    /// <summary>
    /// Blank names are ignored. The name is searched only among plotted channels.
    /// </summary>
    private void SetActiveChannel(string channelName)
    {
      if (!String.IsNullOrWhiteSpace(channelName))
      {
        _activeChannel = this._selectedChannels.FirstOrDefault(s => s.Name == channelName);
        txtActiveChannel.Text = _activeChannel.Name;
      }
    }

    /// <summary>
    /// The index is in the reader's order, not the displayed list order.
    /// </summary>
    public void SetChannel(int index)
    {
      SetChannel(_reader.GetChannels()[index].Name);
    }

    public void SetChannel(string name)
    {
      // Unchecking the mode makes the list handler take its single-channel path. Setting
      // SelectedIndex raises that handler, which does the real work. An unknown name changes
      // nothing else.
      multichannelModeToolStripMenuItem.Checked = false;
      for (int i = 0; i < listChannels.Items.Count; i++)
      {
        if (listChannels.Items[i].ToString() == name)
        {
          listChannels.SelectedIndex = i;
          return;
        }
      }
    }

    /// <summary>
    /// Sets the cursor from outside and updates an open dialog. It does not raise
    /// OnSelectionChange, so a host can call it from its own handler without a loop.
    /// </summary>
    public void SetSelection(long start, long end)
    {
      SetCursor(start, end);
      chartData.UpdateChart();
      if (_dlgAnalyze != null && !_dlgAnalyze.IsDisposed) _dlgAnalyze.SetSelection(_cursorStart, _cursorEnd);
    }
    #endregion

    #region Multi-Channel Chart
    /// <summary>
    /// Adds the list selections to the plotted set: on the primary axis in single mode, on the
    /// secondary axis in multichannel mode. Names the reader does not know are skipped, and
    /// channels already plotted keep their axis.
    /// </summary>
    private void UpdateSelectedChannels()
    {

      ExpeDataChart.Axis axis = ExpeDataChart.Axis.Primary;
      if (InMultichannelMode())
      {
        axis = ExpeDataChart.Axis.Secondary;
      }

      foreach (object channel in listChannels.SelectedItems)
      {
        int index = _reader.GetChannelByName(channel.ToString());
        if (index < 0) continue;
        if (!_selectedChannels.Any(s => s.Name == channel.ToString()))
        {
          _selectedChannels.Add(new ExpeDataChart.GraphChannel() 
          { 
            Index = index, 
            Name = _reader.GetChannels()[index].Name, 
            Unit = "", 
            Axis = axis 
          });
        }
      }

      // If nothing is left in single mode, fall back to the reader's first channel. Setting
      // SelectedIndex can raise listChannels_SelectedIndexChanged again.
      if (!InMultichannelMode() && _selectedChannels.Count == 0)
      {
        _selectedChannels.Add(new ExpeDataChart.GraphChannel() { Index = 0, Name = _reader.GetChannels()[0].Name, Unit = "", Axis = ExpeDataChart.Axis.Primary });
        SetActiveChannel(_reader.GetChannels()[0].Name);
        listChannels.SelectedIndex = 0;
      }
    }

    /// <summary>
    /// Keeps only channels named in either axis list. A copy is walked because removing from a list
    /// while iterating it throws.
    /// </summary>
    private void RemoveUnselectedChannels()
    {
      List<ExpeDataChart.GraphChannel> selectedCopy = new List<ExpeDataChart.GraphChannel>(_selectedChannels);
      foreach (ExpeDataChart.GraphChannel item in selectedCopy)
      {
        if (!lbPrimaryChart.Items.Contains(item.Name) && !lbSecondaryChart.Items.Contains(item.Name))
        {
          _selectedChannels.Remove(_selectedChannels.FirstOrDefault(s => s.Name == item.Name));
        }
      }
    }

    /// <summary>
    /// The sender's tag picks the target axis list. A channel is first removed from both lists, so
    /// it always sits in at most one. An already plotted channel only has its axis changed;
    /// otherwise it is added.
    /// </summary>
    private void btnAdd_Click(object sender, EventArgs e)
    {
      string tag = GetTagFromControl(sender, "PrimaryChart");
      foreach (object channel in listChannels.SelectedItems)
      {

        if (_reader.GetChannelByName(channel.ToString()) < 0) continue;
        ListBox listBox = tag == "PrimaryChart" ? lbPrimaryChart :
          tag == "SecondaryChart" ? lbSecondaryChart : null;
        // A sender whose tag names neither axis list adds nothing.
        if (listBox == null) continue;
        if (!listBox.Items.Contains(channel))
        {
          lbPrimaryChart.Items.Remove(channel);
          lbSecondaryChart.Items.Remove(channel);
          listBox.Items.Add(channel.ToString());
          if (_selectedChannels.Any(s => s.Name == channel.ToString()))
          {
            _selectedChannels.FirstOrDefault(s => s.Name == channel.ToString()).Axis = tag == "PrimaryChart" ? ExpeDataChart.Axis.Primary : ExpeDataChart.Axis.Secondary;
          }
          else
          {
            int index = _reader.GetChannelByName(channel.ToString());
            _selectedChannels.Add(new ExpeDataChart.GraphChannel() { Index = index, Name = _reader.GetChannels()[index].Name, Unit = "", Axis = tag == "PrimaryChart" ? ExpeDataChart.Axis.Primary : ExpeDataChart.Axis.Secondary });
          }
        }
      }
      SetChartLegend();
    }

    /// <summary>
    /// The tag picks the list. The context menu's Remove item has no tag of its own and uses the
    /// one SetAxesContextMenuTag stored on contextAxes.
    /// </summary>
    private void btnRemove_Click(object sender, EventArgs e)
    {
      string tag = GetTagFromControl(sender, "PrimaryChart");
      ListBox listBox = tag == "PrimaryChart" ? lbPrimaryChart :
        tag == "SecondaryChart" ? lbSecondaryChart : null;
      if (listBox != null)
      {
        // Always removes SelectedItems[0], because removing an item shrinks the selection
        // collection that is being drained.
        while (listBox.SelectedItems.Count != 0)
        {
           _selectedChannels.Remove(_selectedChannels.FirstOrDefault(s => s.Name == listBox.SelectedItems[0].ToString()));
           listBox.Items.Remove(listBox.SelectedItems[0]);
        }
      }
      SetChartLegend();
    }

    /// <summary>
    /// Rows 0 and 2 of tbChannels hold the axis panels, and the middle row is sized by percent.
    /// Collapsing the outer rows to 2 px gives the channel list the freed height.
    /// </summary>
    private void ToggleMultiChannelComponents(bool isVisible)
    {
      // Multichannel menu
      this.pnlPrimaryChart.Visible = isVisible;
      this.pnlSecondaryChart.Visible = isVisible;

      this.addToPrimaryAxisToolStripMenuItem.Enabled = isVisible;
      this.addToSecondaryAxisToolStripMenuItem.Enabled = isVisible;

      // Resize multichannel panels
      this.tbChannels.RowStyles[0].Height = isVisible ? 116 : 2;
      this.tbChannels.RowStyles[2].Height = isVisible ? 116 : 2;
    }

    #endregion

    /// <summary>
    /// Opens the Fixed Axes dialog filled with the current axis limits and visible dates. OK stores
    /// a filter and Abort clears it. Any other result changes nothing. Both stored paths redraw
    /// through SetChartLegend, which is what passes the filter to the chart.
    /// </summary>
    private void fixedAxesToolStripMenuItem_Click(object sender, EventArgs e)
    {
      ExpeDataChart.GraphFixedAxis initialValues = new ExpeDataChart.GraphFixedAxis() {
        MinPrimaryY = chartData.ChartAreas[0].AxisY.Minimum, MaxPrimaryY = chartData.ChartAreas[0].AxisY.Maximum, 
        MinSecondaryY = chartData.ChartAreas[0].AxisY2.Minimum, MaxSecondaryY = chartData.ChartAreas[0].AxisY2.Maximum, 
        StartDate = chartData.FocalStartDate, EndDate = chartData.FocalEndDate 
      };

      DlgGraphAxisFilter dlg = new DlgGraphAxisFilter(initialValues);
      dlg.RecordingStartDate = chartData.StartDate;
      DialogResult result = dlg.ShowDialog();

      if (result == DialogResult.OK)
      {
        _axisFilter = new ExpeDataChart.GraphFixedAxis() { 
          MinPrimaryY = dlg.MinPrimaryY, MaxPrimaryY = dlg.MaxPrimaryY, 
          MinSecondaryY = dlg.MinSecondaryY, MaxSecondaryY = dlg.MaxSecondaryY, 
          StartDate = dlg.StartDate, EndDate = dlg.EndDate 
        };
        SetChartLegend();
        fixedAxesToolStripMenuItem.Checked = true;
      }
      else if (result == DialogResult.Abort)
      {
        fixedAxesToolStripMenuItem.Checked = false;
        _axisFilter = null;
        SetChartLegend();
      }
    }

    /// <summary>
    /// The designer leaves the axis panels visible at full height, so they are hidden here when the
    /// form first shows.
    /// </summary>
    private void Graph_Load(object sender, EventArgs e)
    {
      ToggleMultiChannelComponents(false);
    }

    /// <summary>
    /// Selecting in an axis list only changes the active channel. Clearing listChannels to -1 makes
    /// its handler return early, so the plot is not rebuilt.
    /// </summary>
    private void lbPrimaryChart_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (lbPrimaryChart.SelectedIndex == -1) return;
      listChannels.SelectedIndex = -1;
      lbSecondaryChart.SelectedIndex = -1;
      string SelectedChannel = (sender as System.Windows.Forms.ListBox).SelectedItem != null ? (sender as System.Windows.Forms.ListBox).SelectedItem.ToString() : string.Empty;
      SetActiveChannel(SelectedChannel);
    }

    /// <summary>
    /// Same as the primary list, mirrored for the secondary list.
    /// </summary>
    private void lbSecondaryChart_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (lbSecondaryChart.SelectedIndex == -1) return;
      listChannels.SelectedIndex = -1;
      lbPrimaryChart.SelectedIndex = -1;
      string SelectedChannel = (sender as System.Windows.Forms.ListBox).SelectedItem != null ? (sender as System.Windows.Forms.ListBox).SelectedItem.ToString() : string.Empty;
      SetActiveChannel(SelectedChannel);
    }

    /// <summary>
    /// Shared by the View menu item and the channel-list context item; both check marks are kept
    /// equal.
    /// </summary>
    private void multichannelModeToolStripMenuItem_Click(object sender, EventArgs e)
    {
      multichannelModeToolStripMenuItem.Checked = !multichannelModeToolStripMenuItem.Checked;
      multiChannelModeToolStripMenuItem1.Checked = multichannelModeToolStripMenuItem.Checked;
      if (multichannelModeToolStripMenuItem.Checked)
      {
        ToggleMultiChannelComponents(true);
      }
      else
      {
        // In case they forget they are in multichannelmode and are
        // plotting things on another axis. Hiding the panel and 
        // leaving orphaned selection elements around would be confusing
        ToggleMultiChannelComponents(false);

        // This prevents a bug if you deselect items in the listbox
        // while in multichannelchart mode. 
        lbPrimaryChart.Items.Clear();
        lbSecondaryChart.Items.Clear();

        // With the axis lists empty, this removes every plotted channel. The next call re-adds the
        // list selection on the primary axis, because the mode is now off.
        RemoveUnselectedChannels();
        UpdateSelectedChannels();

        SetChartLegend();
      }
    }

    #region Channel Sort
    /// <summary>
    /// Both sort buttons rebuild the list, which drops the current list selection but leaves the
    /// plot as it is.
    /// </summary>
    private void btnChanSortAlpha_Click(object sender, EventArgs e)
    {
      SetChannelList(_reader.GetChannels().OrderBy(a => NormalizeChannel(a.Name)));
    }

    private string NormalizeChannelName(string original)
    {
      return original;
    }

    private void btnChanSortNum_Click(object sender, EventArgs e)
    {
      SetChannelList(_reader.GetChannels());
    }
    #endregion

    private void GraphKeyPress(object sender, KeyPressEventArgs e)
    {
      Console.WriteLine(e.KeyChar);
    }

    private void CheckKeyPress(object sender, PreviewKeyDownEventArgs e)
    {
      Console.WriteLine("Checking key press");
      e.IsInputKey = IsInputKey(e.KeyData);
    }

    /// <summary>
    /// Builds a sort key, not a display name. Only the part after the last '_' changes: digits are
    /// left-padded to 4 with '0', and a single capital letter to 4 with 'A'. So "Temp_7" becomes
    /// "Temp_0007" and sorts before "Temp_12" (becoming "Temp_0012"), and "Valve_B" becomes
    /// "Valve_AAAB". Names without '_' and segments already 4 or more long stay as they are.
    /// </summary>
    public static string NormalizeChannel(string original)
    {
      string[] splitString = original.Split('_');
      if (splitString.Length == 1) return original;
      int toNormalize = splitString.Length - 1;
      if (IsDigitSequence(splitString[toNormalize]))
      {
        splitString[toNormalize] = splitString[toNormalize].PadLeft(4, '0');
      }
      else if (IsSingleUpperCaseLetter(splitString[toNormalize]))
      {
        splitString[toNormalize] = splitString[toNormalize].PadLeft(4, 'A');
      }
      return String.Join("_", splitString);
    }

    /// <summary>
    /// One or more ASCII digits; the empty string fails.
    /// </summary>
    private static bool IsDigitSequence(string sequence)
    {
      Regex regex = new Regex(@"^[0-9]+$");
      Match match = regex.Match(sequence);
      return match.Success;
    }

    /// <summary>
    /// Exactly one ASCII capital letter.
    /// </summary>
    private static bool IsSingleUpperCaseLetter(string sequence)
    {
      Regex regex = new Regex(@"^[A-Z]$");
      Match match = regex.Match(sequence);
      return match.Success;
    }

    /// <summary>
    /// Waits for a marker key, then stores it at the sample under the chart cursor as read after
    /// the key press. Escape returns null and adds nothing.
    /// </summary>
    private async void AddMarker(object sender, EventArgs e)
    {
      char? key = await RequestMarkerKey();
      if (!key.HasValue) return;
      long sample = chartData.GetSampleAtCursor();
      _reader.AddMarker(sample, key.Value);
      chartData.UpdateChart();
    }

    /// <summary>
    /// KeyPreview lets the form see key presses before the focused control. The handler sets the
    /// flag on the UI thread, and awaiting the background wait keeps that thread free to deliver
    /// them. Keys that are neither alphanumeric nor Escape are ignored and waiting goes on.
    /// Afterwards KeyPreview is set to false, the handler is removed and the prompt is hidden.
    /// </summary>
    private async Task<char?> RequestMarkerKey()
    {
      char? markerKey = null;
      bool awaitingKeypress = true;
      KeyPreview = true;
      KeyPressEventHandler handler = new KeyPressEventHandler(delegate (object sender, KeyPressEventArgs args) 
      {
        if (IsAlphanumericKey(args.KeyChar))
        {
          Console.WriteLine(String.Format("KeyPress: {0} ({1})", args.KeyChar, Convert.ToInt16(args.KeyChar)));
          markerKey = args.KeyChar;
          awaitingKeypress = false;
        }
        else if(IsEscapeKey(args.KeyChar))
        {
          awaitingKeypress = false;
        }
      });
      KeyPress += handler;

      SetMarkerKeyPromptVisibility(true);
      await Task.Run(() => {
        while (awaitingKeypress) { }
      });

      KeyPreview = false;
      KeyPress -= handler;
      SetMarkerKeyPromptVisibility(false);

      return markerKey;
    }

    /// <summary>
    /// Accepts '0'–'9' (48–57), 'A'–'Z' (65–90) and 'a'–'z' (97–122). For example '_' (95) falls in
    /// the 90–97 gap and is rejected.
    /// </summary>
    private bool IsAlphanumericKey(char key)
    {
      short value = Convert.ToInt16(key);
      if (value < 48) return false; 
      if (value > 57 && value < 65) return false;
      if (value > 90 && value < 97) return false;
      if (value > 122) return false;
      return true;
    }

    private bool IsEscapeKey(char key)
    {
      // 27 is the ASCII escape character.
      return Convert.ToInt16(key) == 27;
    }

    /// <summary>
    /// The prompt panel overlaps the chart, so it is raised while shown and sent back when hidden.
    /// </summary>
    private void SetMarkerKeyPromptVisibility(bool visible)
    {
      markerKeyPromptPanel.Visible = visible;
      if(visible)
      {
        markerKeyPromptPanel.BringToFront();
      }
      else
      {
        markerKeyPromptPanel.SendToBack();
      }
    }

    /// <summary>
    /// The View items and the chart context items carry the tags "Coarse", "Medium" or "Fine". Any
    /// other tag is ignored.
    /// </summary>
    private void SetDrawingMode(object sender, EventArgs e)
    {
      string tag = GetTagFromControl(sender);
      ExpeDataChart.DrawingMode mode;
      switch (tag)
      {
        case "Coarse":
          mode = ExpeDataChart.DrawingMode.Coarse;
          break;
        case "Medium":
          mode = ExpeDataChart.DrawingMode.Medium;
          break;
        case "Fine":
          mode = ExpeDataChart.DrawingMode.Fine;
          break;
        default:
          return;
      }
      this.SetDrawingMode(mode);
    }

    /// <summary>
    /// The tag is read from the sender when it has one. A menu item with no tag falls back to its
    /// context menu's tag, which SetAxesContextMenuTag sets on mouse enter so that one Remove item
    /// serves both axis lists. defaultTag is returned for any other kind of sender.
    /// </summary>
    private string GetTagFromControl(object sender, string defaultTag = "")
    {
      string tag = defaultTag;
      if (sender is ToolStripMenuItem)
      {
        tag = (string)((ToolStripMenuItem)sender).Tag;
        if(tag == null) {
          if(((ToolStripMenuItem)sender).Owner is ContextMenuStrip) {
            tag = (string)((ContextMenuStrip)((ToolStripMenuItem)sender).Owner).Tag;
          }
        }
      }
      else if (sender is Button)
      {
        tag = Convert.ToString((sender as Button).Tag);
      }
      else if (sender is ListBox)
      {
        tag = (string)((ListBox)sender).Tag;
      }
      return tag;
    }

    /// <summary>
    /// Checks one View item exclusively and copies the checks to the context items, so both menus
    /// agree. The mode is then applied and the chart redrawn.
    /// </summary>
    private void SetDrawingMode(ExpeDataChart.DrawingMode mode)
    {
      switch (mode) { 
        case ExpeDataChart.DrawingMode.Coarse:
          viewFineToolStripMenuItem.Checked = false;
          viewMediumToolStripMenuItem.Checked = false;
          viewCoarseToolStripMenuItem.Checked = true;
          break;
        case ExpeDataChart.DrawingMode.Medium:
          viewFineToolStripMenuItem.Checked = false;
          viewMediumToolStripMenuItem.Checked = true;
          viewCoarseToolStripMenuItem.Checked = false;
          break;
        case ExpeDataChart.DrawingMode.Fine:
          viewFineToolStripMenuItem.Checked = true;
          viewMediumToolStripMenuItem.Checked = false;
          viewCoarseToolStripMenuItem.Checked = false;
          break;
      }
      contextFineToolStripMenuItem.Checked = viewFineToolStripMenuItem.Checked;
      contextMediumToolStripMenuItem.Checked = viewMediumToolStripMenuItem.Checked;
      contextCoarseToolStripMenuItem.Checked = viewCoarseToolStripMenuItem.Checked;

      chartData.Mode = mode;
      chartData.UpdateChart();
    }

    /// <summary>
    /// Runs on any mouse button, so a right click selects the row under the pointer before the
    /// context menu acts on it. No row there gives -1, which clears the selection. Setting
    /// SelectedIndex raises the list's SelectedIndexChanged.
    /// </summary>
    private void ListBoxRightClickSelect(object sender, MouseEventArgs e)
    {
      int index = ((ListBox)sender).IndexFromPoint(e.X, e.Y);
      ((ListBox)sender).SelectedIndex = index;
    }

    private void SetAxesContextMenuTag(object sender, EventArgs e)
    {
      // Stores "PrimaryChart" or "SecondaryChart" on the shared context menu when the pointer
      // enters an axis list, so its Remove item targets that list.
      contextAxes.Tag = GetTagFromControl(sender);
    }

    /// <summary>
    /// Adds a menu item to the specified menu. Use . (dot) to seperate
    /// sub-menus. Will create dropdowns if they don't exist.
    /// </summary>
    /// <param name="name">Name of the item to add</param>
    /// <param name="callback">A callback that will be executed when the item is clicked</param>
    public void AddMenuItem(string name, Action<object, GraphEventArgs> callback)
    {
      ToolStripMenuItem item = FindMenuItem(name);
      // Each call adds one more Click handler, so registering the same name twice runs both
      // callbacks.
      item.Click += new EventHandler((s, a) => {
        // The state is captured at click time, not when the item was added.
        GraphEventArgs args = GenerateGraphEventArgs();
        try
        {
          callback(this, args);
          chartData.ResetChart();
        }
        catch(GraphCommandException)
        {
        }
      });
    }

    public void RegisterAnalyzeMenuItem(string name, Action<object, GraphEventArgs> callback)
    {
      // The entry takes effect the next time ShowDlgAnalyze builds a dialog. A name already
      // registered makes Dictionary.Add throw ArgumentException.
      _analyzeMenuItems.Add(name, callback);
    }

    public void RegisterAnalyzeMenuItem(Dictionary<string, Action<object, GraphEventArgs>> items)
    {
      foreach(KeyValuePair<string, Action<object, GraphEventArgs>> kvp in items)
      {
        RegisterAnalyzeMenuItem(kvp.Key, kvp.Value);
      }
    }
    
    /// <summary>
    /// Generate an EventArgs structure describing the current state
    /// </summary>
    /// <returns></returns>
    private GraphEventArgs GenerateGraphEventArgs()
    {
      GraphEventArgs args = new GraphEventArgs();
      args.CursorStart = _cursorStart;
      args.CursorEnd = _cursorEnd;
      // Copied into arrays, so receivers get a snapshot that later plot changes do not alter.
      args.SelectedChannels = this._selectedChannels.Select(x => x.Name).ToArray();
      args.SelectedChannelIndices = this._selectedChannels.Select(x => x.Index).ToArray();
      args.Samples = _reader.ReadSampleCount();
      return args;
    }

    /// <summary>
    /// Finds a menu item. More properly, this finds the specified sub-child,
    /// creating any part of the path that doesn't exist.
    /// </summary>
    /// <param name="name"></param>
    /// <returns></returns>
    private ToolStripMenuItem FindMenuItem(string name)
    {
      // Only the empty string is rejected here.
      if (name == "") throw new ArgumentException("Menu item cannot be null");
      // For example, "Tools.Export" finds or creates "Tools" on menuStrip1, then "Export" under
      // it, and returns "Export".
      List<string> menuList = name.Split('.').ToList();
      ToolStripMenuItem root = this.menuStrip1.FindChild(menuList[0]) ?? this.menuStrip1.CreateChild(menuList[0]);
      menuList.RemoveAt(0);
      foreach (string menuName in menuList)
      {
        root = root.FindChild(menuName) ?? root.CreateChild(menuName);
      }
      return root;
    }

    private void selectedDataToolStripMenuItem_Click(object sender, EventArgs e)
    {
      // Opens the analysis dialog for the current cursor range and first plotted channel.
      ShowDlgAnalyze();
    }

    #region Windows Form Designer generated code
    private System.ComponentModel.IContainer components = null;

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// The tags ("PrimaryChart", "SecondaryChart", "Coarse", "Medium", "Fine") and item texts
    /// ("Red", "Select" and so on) set here are the strings the handlers switch on. Renaming them
    /// breaks those handlers.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea1 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
      System.Windows.Forms.DataVisualization.Charting.Legend legend1 = new System.Windows.Forms.DataVisualization.Charting.Legend();
      System.Windows.Forms.DataVisualization.Charting.Series series1 = new System.Windows.Forms.DataVisualization.Charting.Series();
      System.Windows.Forms.DataVisualization.Charting.Title title1 = new System.Windows.Forms.DataVisualization.Charting.Title();
      this.picSampleFg = new System.Windows.Forms.PictureBox();
      this.picSampleBg = new System.Windows.Forms.PictureBox();
      this.statusStrip1 = new System.Windows.Forms.StatusStrip();
      this.txtSampleCount = new System.Windows.Forms.ToolStripStatusLabel();
      this.txtSampleTime = new System.Windows.Forms.ToolStripStatusLabel();
      this.txtSampleNumber = new System.Windows.Forms.ToolStripStatusLabel();
      this.txtSampleValue = new System.Windows.Forms.ToolStripStatusLabel();
      this.txtActiveChannel = new System.Windows.Forms.ToolStripStatusLabel();
      this.menuStrip1 = new System.Windows.Forms.MenuStrip();
      this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.closeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.selectionModeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.selectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.zoomToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.colorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightColorRed = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightColorGreen = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightColorBlue = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightColorYellow = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightColorPurple = new System.Windows.Forms.ToolStripMenuItem();
      this.highlightColorOrange = new System.Windows.Forms.ToolStripMenuItem();
      this.toggleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.redToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.greenToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.blueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.yellowToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.orangeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.purpleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
      this.allToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.noneToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.clearToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.redToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.greenToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.blueToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.yellowToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.orangeToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.purpleToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
      this.allToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
      this.addMarkerToolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
      this.viewToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.showMarkersToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.fixedAxesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.drawingModeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.viewCoarseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.viewMediumToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.viewFineToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
      this.multichannelModeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.lbPrimaryChart = new System.Windows.Forms.ListBox();
      this.contextAxes = new System.Windows.Forms.ContextMenuStrip(this.components);
      this.removeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.btnPrimaryAdd = new System.Windows.Forms.Button();
      this.btnPrimaryRemove = new System.Windows.Forms.Button();
      this.lblPrimaryAxis = new System.Windows.Forms.Label();
      this.lblSecondaryAxis = new System.Windows.Forms.Label();
      this.btnSecondaryRemove = new System.Windows.Forms.Button();
      this.btnSecondaryAdd = new System.Windows.Forms.Button();
      this.lbSecondaryChart = new System.Windows.Forms.ListBox();
      this.tbChannels = new System.Windows.Forms.TableLayoutPanel();
      this.pnlSecondaryChart = new System.Windows.Forms.Panel();
      this.pnlPrimaryChart = new System.Windows.Forms.Panel();
      this.pnlChannels = new System.Windows.Forms.Panel();
      this.btnSortAlpha = new System.Windows.Forms.Button();
      this.btnSortDefault = new System.Windows.Forms.Button();
      this.listChannels = new System.Windows.Forms.ListBox();
      this.contextChannels = new System.Windows.Forms.ContextMenuStrip(this.components);
      this.addToPrimaryAxisToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.addToSecondaryAxisToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
      this.multiChannelModeToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.contextGraph = new System.Windows.Forms.ContextMenuStrip(this.components);
      this.addMarkerToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.showMarkersToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
      this.drawingDetailToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.contextCoarseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.contextMediumToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.contextFineToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.addMarkerToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.markerKeyPromptPanel = new System.Windows.Forms.Panel();
      this.label2 = new System.Windows.Forms.Label();
      this.chartData = new ExpeDataChart();
      this.selectedDataToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
      this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
      ((System.ComponentModel.ISupportInitialize)(this.picSampleFg)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.picSampleBg)).BeginInit();
      this.statusStrip1.SuspendLayout();
      this.menuStrip1.SuspendLayout();
      this.contextAxes.SuspendLayout();
      this.tbChannels.SuspendLayout();
      this.pnlSecondaryChart.SuspendLayout();
      this.pnlPrimaryChart.SuspendLayout();
      this.pnlChannels.SuspendLayout();
      this.contextChannels.SuspendLayout();
      this.contextGraph.SuspendLayout();
      this.markerKeyPromptPanel.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.chartData)).BeginInit();
      this.SuspendLayout();
      // 
      // picSampleFg
      // 
      this.picSampleFg.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.picSampleFg.BackColor = System.Drawing.Color.FromArgb(31, 120, 180);
      this.picSampleFg.Location = new System.Drawing.Point(89, 632);
      this.picSampleFg.Name = "picSampleFg";
      this.picSampleFg.Size = new System.Drawing.Size(678, 12);
      this.picSampleFg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
      this.picSampleFg.TabIndex = 33;
      this.picSampleFg.TabStop = false;
      // 
      // picSampleBg
      // 
      this.picSampleBg.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.picSampleBg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.picSampleBg.Location = new System.Drawing.Point(13, 632);
      this.picSampleBg.Name = "picSampleBg";
      this.picSampleBg.Size = new System.Drawing.Size(797, 12);
      this.picSampleBg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
      this.picSampleBg.TabIndex = 32;
      this.picSampleBg.TabStop = false;
      // 
      // statusStrip1
      // 
      this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.txtSampleCount,
        this.txtSampleTime,
        this.txtSampleNumber,
        this.txtSampleValue,
        this.txtActiveChannel});
      this.statusStrip1.Location = new System.Drawing.Point(0, 658);
      this.statusStrip1.Name = "statusStrip1";
      this.statusStrip1.Padding = new System.Windows.Forms.Padding(0);
      this.statusStrip1.Size = new System.Drawing.Size(984, 24);
      this.statusStrip1.SizingGrip = false;
      this.statusStrip1.TabIndex = 34;
      this.statusStrip1.Text = "statusStrip1";
      // 
      // txtSampleCount
      // 
      this.txtSampleCount.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
      this.txtSampleCount.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
      this.txtSampleCount.Name = "txtSampleCount";
      this.txtSampleCount.Size = new System.Drawing.Size(880, 19);
      this.txtSampleCount.Spring = true;
      this.txtSampleCount.Text = "---";
      this.txtSampleCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      // 
      // txtSampleTime
      // 
      this.txtSampleTime.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
      this.txtSampleTime.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
      this.txtSampleTime.Name = "txtSampleTime";
      this.txtSampleTime.Size = new System.Drawing.Size(26, 19);
      this.txtSampleTime.Text = "---";
      // 
      // txtSampleNumber
      // 
      this.txtSampleNumber.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
      this.txtSampleNumber.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
      this.txtSampleNumber.Name = "txtSampleNumber";
      this.txtSampleNumber.Size = new System.Drawing.Size(26, 19);
      this.txtSampleNumber.Text = "---";
      // 
      // txtSampleValue
      // 
      this.txtSampleValue.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
      this.txtSampleValue.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
      this.txtSampleValue.Name = "txtSampleValue";
      this.txtSampleValue.Size = new System.Drawing.Size(26, 19);
      this.txtSampleValue.Text = "---";
      // 
      // txtActiveChannel
      // 
      this.txtActiveChannel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
      this.txtActiveChannel.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter;
      this.txtActiveChannel.Name = "txtActiveChannel";
      this.txtActiveChannel.Size = new System.Drawing.Size(26, 19);
      this.txtActiveChannel.Text = "---";
      // 
      // menuStrip1
      // 
      this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.fileToolStripMenuItem,
        this.editToolStripMenuItem,
        this.viewToolStripMenuItem});
      this.menuStrip1.Location = new System.Drawing.Point(0, 0);
      this.menuStrip1.Name = "menuStrip1";
      this.menuStrip1.Size = new System.Drawing.Size(984, 24);
      this.menuStrip1.TabIndex = 35;
      this.menuStrip1.Text = "menuStrip1";
      // 
      // fileToolStripMenuItem
      // 
      this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.closeToolStripMenuItem});
      this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
      this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
      this.fileToolStripMenuItem.Text = "&File";
      // 
      // closeToolStripMenuItem
      // 
      this.closeToolStripMenuItem.Name = "closeToolStripMenuItem";
      this.closeToolStripMenuItem.Size = new System.Drawing.Size(93, 22);
      this.closeToolStripMenuItem.Text = "Exit";
      this.closeToolStripMenuItem.Click += new System.EventHandler(this.closeToolStripMenuItem_Click);
      // 
      // editToolStripMenuItem
      // 
      this.editToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.selectionModeToolStripMenuItem,
        this.highlightsToolStripMenuItem,
        this.toolStripSeparator6,
        this.addMarkerToolStripMenuItem2});
      this.editToolStripMenuItem.Name = "editToolStripMenuItem";
      this.editToolStripMenuItem.Size = new System.Drawing.Size(39, 20);
      this.editToolStripMenuItem.Text = "Edit";
      // 
      // selectionModeToolStripMenuItem
      // 
      this.selectionModeToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.selectToolStripMenuItem,
        this.highlightToolStripMenuItem,
        this.zoomToolStripMenuItem});
      this.selectionModeToolStripMenuItem.Name = "selectionModeToolStripMenuItem";
      this.selectionModeToolStripMenuItem.Size = new System.Drawing.Size(181, 22);
      this.selectionModeToolStripMenuItem.Text = "Selection Mode";
      // 
      // selectToolStripMenuItem
      // 
      this.selectToolStripMenuItem.Checked = true;
      this.selectToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.selectToolStripMenuItem.Name = "selectToolStripMenuItem";
      this.selectToolStripMenuItem.Size = new System.Drawing.Size(124, 22);
      this.selectToolStripMenuItem.Text = "Select";
      this.selectToolStripMenuItem.Click += new System.EventHandler(this.SelectMode);
      // 
      // highlightToolStripMenuItem
      // 
      this.highlightToolStripMenuItem.Name = "highlightToolStripMenuItem";
      this.highlightToolStripMenuItem.Size = new System.Drawing.Size(124, 22);
      this.highlightToolStripMenuItem.Text = "Highlight";
      this.highlightToolStripMenuItem.Click += new System.EventHandler(this.SelectMode);
      // 
      // zoomToolStripMenuItem
      // 
      this.zoomToolStripMenuItem.Name = "zoomToolStripMenuItem";
      this.zoomToolStripMenuItem.Size = new System.Drawing.Size(124, 22);
      this.zoomToolStripMenuItem.Text = "Zoom";
      this.zoomToolStripMenuItem.Click += new System.EventHandler(this.SelectMode);
      // 
      // highlightsToolStripMenuItem
      // 
      this.highlightsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.colorToolStripMenuItem,
        this.toggleToolStripMenuItem,
        this.clearToolStripMenuItem});
      this.highlightsToolStripMenuItem.Name = "highlightsToolStripMenuItem";
      this.highlightsToolStripMenuItem.Size = new System.Drawing.Size(181, 22);
      this.highlightsToolStripMenuItem.Text = "Highlights";
      // 
      // colorToolStripMenuItem
      // 
      this.colorToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.highlightColorRed,
        this.highlightColorGreen,
        this.highlightColorBlue,
        this.highlightColorYellow,
        this.highlightColorPurple,
        this.highlightColorOrange});
      this.colorToolStripMenuItem.Name = "colorToolStripMenuItem";
      this.colorToolStripMenuItem.Size = new System.Drawing.Size(117, 22);
      this.colorToolStripMenuItem.Text = "Color";
      // 
      // highlightColorRed
      // 
      this.highlightColorRed.Name = "highlightColorRed";
      this.highlightColorRed.Size = new System.Drawing.Size(113, 22);
      this.highlightColorRed.Text = "Red";
      this.highlightColorRed.Click += new System.EventHandler(this.ChangeHighlight);
      // 
      // highlightColorGreen
      // 
      this.highlightColorGreen.Name = "highlightColorGreen";
      this.highlightColorGreen.Size = new System.Drawing.Size(113, 22);
      this.highlightColorGreen.Text = "Green";
      this.highlightColorGreen.Click += new System.EventHandler(this.ChangeHighlight);
      // 
      // highlightColorBlue
      // 
      this.highlightColorBlue.Name = "highlightColorBlue";
      this.highlightColorBlue.Size = new System.Drawing.Size(113, 22);
      this.highlightColorBlue.Text = "Blue";
      this.highlightColorBlue.Click += new System.EventHandler(this.ChangeHighlight);
      // 
      // highlightColorYellow
      // 
      this.highlightColorYellow.Checked = true;
      this.highlightColorYellow.CheckState = System.Windows.Forms.CheckState.Checked;
      this.highlightColorYellow.Name = "highlightColorYellow";
      this.highlightColorYellow.Size = new System.Drawing.Size(113, 22);
      this.highlightColorYellow.Text = "Yellow";
      this.highlightColorYellow.Click += new System.EventHandler(this.ChangeHighlight);
      // 
      // highlightColorPurple
      // 
      this.highlightColorPurple.Name = "highlightColorPurple";
      this.highlightColorPurple.Size = new System.Drawing.Size(113, 22);
      this.highlightColorPurple.Text = "Purple";
      this.highlightColorPurple.Click += new System.EventHandler(this.ChangeHighlight);
      // 
      // highlightColorOrange
      // 
      this.highlightColorOrange.Name = "highlightColorOrange";
      this.highlightColorOrange.Size = new System.Drawing.Size(113, 22);
      this.highlightColorOrange.Text = "Orange";
      this.highlightColorOrange.Click += new System.EventHandler(this.ChangeHighlight);
      // 
      // toggleToolStripMenuItem
      // 
      this.toggleToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.redToolStripMenuItem,
        this.greenToolStripMenuItem,
        this.blueToolStripMenuItem,
        this.yellowToolStripMenuItem,
        this.orangeToolStripMenuItem,
        this.purpleToolStripMenuItem,
        this.toolStripSeparator3,
        this.allToolStripMenuItem1,
        this.noneToolStripMenuItem});
      this.toggleToolStripMenuItem.Name = "toggleToolStripMenuItem";
      this.toggleToolStripMenuItem.Size = new System.Drawing.Size(117, 22);
      this.toggleToolStripMenuItem.Text = "Enable";
      // 
      // redToolStripMenuItem
      // 
      this.redToolStripMenuItem.Checked = true;
      this.redToolStripMenuItem.CheckOnClick = true;
      this.redToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.redToolStripMenuItem.Name = "redToolStripMenuItem";
      this.redToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.redToolStripMenuItem.Text = "Red";
      this.redToolStripMenuItem.Click += new System.EventHandler(this.ToggleHighlight);
      // 
      // greenToolStripMenuItem
      // 
      this.greenToolStripMenuItem.Checked = true;
      this.greenToolStripMenuItem.CheckOnClick = true;
      this.greenToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.greenToolStripMenuItem.Name = "greenToolStripMenuItem";
      this.greenToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.greenToolStripMenuItem.Text = "Green";
      this.greenToolStripMenuItem.Click += new System.EventHandler(this.ToggleHighlight);
      // 
      // blueToolStripMenuItem
      // 
      this.blueToolStripMenuItem.Checked = true;
      this.blueToolStripMenuItem.CheckOnClick = true;
      this.blueToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.blueToolStripMenuItem.Name = "blueToolStripMenuItem";
      this.blueToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.blueToolStripMenuItem.Text = "Blue";
      this.blueToolStripMenuItem.Click += new System.EventHandler(this.ToggleHighlight);
      // 
      // yellowToolStripMenuItem
      // 
      this.yellowToolStripMenuItem.Checked = true;
      this.yellowToolStripMenuItem.CheckOnClick = true;
      this.yellowToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.yellowToolStripMenuItem.Name = "yellowToolStripMenuItem";
      this.yellowToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.yellowToolStripMenuItem.Text = "Yellow";
      this.yellowToolStripMenuItem.Click += new System.EventHandler(this.ToggleHighlight);
      // 
      // orangeToolStripMenuItem
      // 
      this.orangeToolStripMenuItem.Checked = true;
      this.orangeToolStripMenuItem.CheckOnClick = true;
      this.orangeToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.orangeToolStripMenuItem.Name = "orangeToolStripMenuItem";
      this.orangeToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.orangeToolStripMenuItem.Text = "Orange";
      this.orangeToolStripMenuItem.Click += new System.EventHandler(this.ToggleHighlight);
      // 
      // purpleToolStripMenuItem
      // 
      this.purpleToolStripMenuItem.Checked = true;
      this.purpleToolStripMenuItem.CheckOnClick = true;
      this.purpleToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.purpleToolStripMenuItem.Name = "purpleToolStripMenuItem";
      this.purpleToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.purpleToolStripMenuItem.Text = "Purple";
      this.purpleToolStripMenuItem.Click += new System.EventHandler(this.ToggleHighlight);
      // 
      // toolStripSeparator3
      // 
      this.toolStripSeparator3.Name = "toolStripSeparator3";
      this.toolStripSeparator3.Size = new System.Drawing.Size(110, 6);
      // 
      // allToolStripMenuItem1
      // 
      this.allToolStripMenuItem1.Name = "allToolStripMenuItem1";
      this.allToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.allToolStripMenuItem1.Text = "All";
      // 
      // noneToolStripMenuItem
      // 
      this.noneToolStripMenuItem.Name = "noneToolStripMenuItem";
      this.noneToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.noneToolStripMenuItem.Text = "None";
      // 
      // clearToolStripMenuItem
      // 
      this.clearToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.redToolStripMenuItem1,
        this.greenToolStripMenuItem1,
        this.blueToolStripMenuItem1,
        this.yellowToolStripMenuItem1,
        this.orangeToolStripMenuItem1,
        this.purpleToolStripMenuItem1,
        this.toolStripSeparator2,
        this.allToolStripMenuItem});
      this.clearToolStripMenuItem.Name = "clearToolStripMenuItem";
      this.clearToolStripMenuItem.Size = new System.Drawing.Size(117, 22);
      this.clearToolStripMenuItem.Text = "Remove";
      // 
      // redToolStripMenuItem1
      // 
      this.redToolStripMenuItem1.Name = "redToolStripMenuItem1";
      this.redToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.redToolStripMenuItem1.Text = "Red";
      this.redToolStripMenuItem1.Click += new System.EventHandler(this.ClearHighlightColor);
      // 
      // greenToolStripMenuItem1
      // 
      this.greenToolStripMenuItem1.Name = "greenToolStripMenuItem1";
      this.greenToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.greenToolStripMenuItem1.Text = "Green";
      this.greenToolStripMenuItem1.Click += new System.EventHandler(this.ClearHighlightColor);
      // 
      // blueToolStripMenuItem1
      // 
      this.blueToolStripMenuItem1.Name = "blueToolStripMenuItem1";
      this.blueToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.blueToolStripMenuItem1.Text = "Blue";
      this.blueToolStripMenuItem1.Click += new System.EventHandler(this.ClearHighlightColor);
      // 
      // yellowToolStripMenuItem1
      // 
      this.yellowToolStripMenuItem1.Name = "yellowToolStripMenuItem1";
      this.yellowToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.yellowToolStripMenuItem1.Text = "Yellow";
      this.yellowToolStripMenuItem1.Click += new System.EventHandler(this.ClearHighlightColor);
      // 
      // orangeToolStripMenuItem1
      // 
      this.orangeToolStripMenuItem1.Name = "orangeToolStripMenuItem1";
      this.orangeToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.orangeToolStripMenuItem1.Text = "Orange";
      this.orangeToolStripMenuItem1.Click += new System.EventHandler(this.ClearHighlightColor);
      // 
      // purpleToolStripMenuItem1
      // 
      this.purpleToolStripMenuItem1.Name = "purpleToolStripMenuItem1";
      this.purpleToolStripMenuItem1.Size = new System.Drawing.Size(113, 22);
      this.purpleToolStripMenuItem1.Text = "Purple";
      this.purpleToolStripMenuItem1.Click += new System.EventHandler(this.ClearHighlightColor);
      // 
      // toolStripSeparator2
      // 
      this.toolStripSeparator2.Name = "toolStripSeparator2";
      this.toolStripSeparator2.Size = new System.Drawing.Size(110, 6);
      // 
      // allToolStripMenuItem
      // 
      this.allToolStripMenuItem.Name = "allToolStripMenuItem";
      this.allToolStripMenuItem.Size = new System.Drawing.Size(113, 22);
      this.allToolStripMenuItem.Text = "All";
      this.allToolStripMenuItem.Click += new System.EventHandler(this.ClearAllHighlights);
      // 
      // toolStripSeparator6
      // 
      this.toolStripSeparator6.Name = "toolStripSeparator6";
      this.toolStripSeparator6.Size = new System.Drawing.Size(178, 6);
      // 
      // addMarkerToolStripMenuItem2
      // 
      this.addMarkerToolStripMenuItem2.Name = "addMarkerToolStripMenuItem2";
      this.addMarkerToolStripMenuItem2.ShortcutKeys = System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.M;
      this.addMarkerToolStripMenuItem2.Size = new System.Drawing.Size(181, 22);
      this.addMarkerToolStripMenuItem2.Text = "Add Marker";
      this.addMarkerToolStripMenuItem2.Click += new System.EventHandler(this.AddMarker);
      // 
      // viewToolStripMenuItem
      // 
      this.viewToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.selectedDataToolStripMenuItem,
        this.toolStripSeparator1,
        this.showMarkersToolStripMenuItem,
        this.fixedAxesToolStripMenuItem,
        this.drawingModeToolStripMenuItem,
        this.toolStripSeparator5,
        this.multichannelModeToolStripMenuItem});
      this.viewToolStripMenuItem.Name = "viewToolStripMenuItem";
      this.viewToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
      this.viewToolStripMenuItem.Text = "View";
      // 
      // showMarkersToolStripMenuItem
      // 
      this.showMarkersToolStripMenuItem.Checked = true;
      this.showMarkersToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.showMarkersToolStripMenuItem.Name = "showMarkersToolStripMenuItem";
      this.showMarkersToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
      this.showMarkersToolStripMenuItem.Text = "Show Markers";
      this.showMarkersToolStripMenuItem.Click += new System.EventHandler(this.ToggleMarkers);
      // 
      // fixedAxesToolStripMenuItem
      // 
      this.fixedAxesToolStripMenuItem.Name = "fixedAxesToolStripMenuItem";
      this.fixedAxesToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
      this.fixedAxesToolStripMenuItem.Text = "Fixed Axes";
      this.fixedAxesToolStripMenuItem.Click += new System.EventHandler(this.fixedAxesToolStripMenuItem_Click);
      // 
      // drawingModeToolStripMenuItem
      // 
      this.drawingModeToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.viewCoarseToolStripMenuItem,
        this.viewMediumToolStripMenuItem,
        this.viewFineToolStripMenuItem});
      this.drawingModeToolStripMenuItem.Name = "drawingModeToolStripMenuItem";
      this.drawingModeToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
      this.drawingModeToolStripMenuItem.Text = "Drawing Detail";
      // 
      // viewCoarseToolStripMenuItem
      // 
      this.viewCoarseToolStripMenuItem.Name = "viewCoarseToolStripMenuItem";
      this.viewCoarseToolStripMenuItem.Size = new System.Drawing.Size(142, 22);
      this.viewCoarseToolStripMenuItem.Tag = "Coarse";
      this.viewCoarseToolStripMenuItem.Text = "Coarse (Fast)";
      this.viewCoarseToolStripMenuItem.Click += new System.EventHandler(this.SetDrawingMode);
      // 
      // viewMediumToolStripMenuItem
      // 
      this.viewMediumToolStripMenuItem.Checked = true;
      this.viewMediumToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.viewMediumToolStripMenuItem.Name = "viewMediumToolStripMenuItem";
      this.viewMediumToolStripMenuItem.Size = new System.Drawing.Size(142, 22);
      this.viewMediumToolStripMenuItem.Tag = "Medium";
      this.viewMediumToolStripMenuItem.Text = "Medium";
      this.viewMediumToolStripMenuItem.Click += new System.EventHandler(this.SetDrawingMode);
      // 
      // viewFineToolStripMenuItem
      // 
      this.viewFineToolStripMenuItem.Name = "viewFineToolStripMenuItem";
      this.viewFineToolStripMenuItem.Size = new System.Drawing.Size(142, 22);
      this.viewFineToolStripMenuItem.Tag = "Fine";
      this.viewFineToolStripMenuItem.Text = "Fine (Slow)";
      this.viewFineToolStripMenuItem.Click += new System.EventHandler(this.SetDrawingMode);
      // 
      // toolStripSeparator5
      // 
      this.toolStripSeparator5.Name = "toolStripSeparator5";
      this.toolStripSeparator5.Size = new System.Drawing.Size(182, 6);
      // 
      // multichannelModeToolStripMenuItem
      // 
      this.multichannelModeToolStripMenuItem.Name = "multichannelModeToolStripMenuItem";
      this.multichannelModeToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
      this.multichannelModeToolStripMenuItem.Text = "Multi-Channel Mode";
      this.multichannelModeToolStripMenuItem.Click += new System.EventHandler(this.multichannelModeToolStripMenuItem_Click);
      // 
      // lbPrimaryChart
      // 
      this.lbPrimaryChart.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.lbPrimaryChart.ContextMenuStrip = this.contextAxes;
      this.lbPrimaryChart.FormattingEnabled = true;
      this.lbPrimaryChart.IntegralHeight = false;
      this.lbPrimaryChart.Location = new System.Drawing.Point(0, 21);
      this.lbPrimaryChart.Name = "lbPrimaryChart";
      this.lbPrimaryChart.Size = new System.Drawing.Size(135, 92);
      this.lbPrimaryChart.TabIndex = 36;
      this.lbPrimaryChart.Tag = "PrimaryChart";
      this.lbPrimaryChart.SelectedIndexChanged += new System.EventHandler(this.lbPrimaryChart_SelectedIndexChanged);
      this.lbPrimaryChart.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ListBoxRightClickSelect);
      this.lbPrimaryChart.MouseEnter += new System.EventHandler(this.SetAxesContextMenuTag);
      // 
      // contextAxes
      // 
      this.contextAxes.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.removeToolStripMenuItem});
      this.contextAxes.Name = "contextAxes";
      this.contextAxes.Size = new System.Drawing.Size(118, 26);
      // 
      // removeToolStripMenuItem
      // 
      this.removeToolStripMenuItem.Name = "removeToolStripMenuItem";
      this.removeToolStripMenuItem.Size = new System.Drawing.Size(117, 22);
      this.removeToolStripMenuItem.Text = "Remove";
      this.removeToolStripMenuItem.Click += new System.EventHandler(this.btnRemove_Click);
      // 
      // btnPrimaryAdd
      // 
      this.btnPrimaryAdd.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.btnPrimaryAdd.AutoSize = true;
      this.btnPrimaryAdd.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.btnPrimaryAdd.Location = new System.Drawing.Point(137, 20);
      this.btnPrimaryAdd.Name = "btnPrimaryAdd";
      this.btnPrimaryAdd.Size = new System.Drawing.Size(24, 24);
      this.btnPrimaryAdd.TabIndex = 37;
      this.btnPrimaryAdd.Tag = "PrimaryChart";
      this.btnPrimaryAdd.Text = "+";
      this.btnPrimaryAdd.UseVisualStyleBackColor = true;
      this.btnPrimaryAdd.Click += new System.EventHandler(this.btnAdd_Click);
      // 
      // btnPrimaryRemove
      // 
      this.btnPrimaryRemove.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.btnPrimaryRemove.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.btnPrimaryRemove.Location = new System.Drawing.Point(137, 45);
      this.btnPrimaryRemove.Name = "btnPrimaryRemove";
      this.btnPrimaryRemove.Size = new System.Drawing.Size(23, 23);
      this.btnPrimaryRemove.TabIndex = 38;
      this.btnPrimaryRemove.Tag = "PrimaryChart";
      this.btnPrimaryRemove.Text = "-";
      this.btnPrimaryRemove.UseVisualStyleBackColor = true;
      this.btnPrimaryRemove.Click += new System.EventHandler(this.btnRemove_Click);
      // 
      // lblPrimaryAxis
      // 
      this.lblPrimaryAxis.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.lblPrimaryAxis.Location = new System.Drawing.Point(1, 1);
      this.lblPrimaryAxis.Margin = new System.Windows.Forms.Padding(1);
      this.lblPrimaryAxis.Name = "lblPrimaryAxis";
      this.lblPrimaryAxis.Size = new System.Drawing.Size(158, 18);
      this.lblPrimaryAxis.TabIndex = 39;
      this.lblPrimaryAxis.Text = "Primary Axis";
      this.lblPrimaryAxis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // lblSecondaryAxis
      // 
      this.lblSecondaryAxis.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.lblSecondaryAxis.Location = new System.Drawing.Point(1, 96);
      this.lblSecondaryAxis.Margin = new System.Windows.Forms.Padding(1);
      this.lblSecondaryAxis.Name = "lblSecondaryAxis";
      this.lblSecondaryAxis.Size = new System.Drawing.Size(158, 18);
      this.lblSecondaryAxis.TabIndex = 43;
      this.lblSecondaryAxis.Text = "Secondary Axis";
      this.lblSecondaryAxis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // btnSecondaryRemove
      // 
      this.btnSecondaryRemove.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.btnSecondaryRemove.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.btnSecondaryRemove.Location = new System.Drawing.Point(137, 28);
      this.btnSecondaryRemove.Name = "btnSecondaryRemove";
      this.btnSecondaryRemove.Size = new System.Drawing.Size(23, 23);
      this.btnSecondaryRemove.TabIndex = 42;
      this.btnSecondaryRemove.Tag = "SecondaryChart";
      this.btnSecondaryRemove.Text = "-";
      this.btnSecondaryRemove.UseVisualStyleBackColor = true;
      this.btnSecondaryRemove.Click += new System.EventHandler(this.btnRemove_Click);
      // 
      // btnSecondaryAdd
      // 
      this.btnSecondaryAdd.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.btnSecondaryAdd.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.btnSecondaryAdd.Location = new System.Drawing.Point(137, 3);
      this.btnSecondaryAdd.Name = "btnSecondaryAdd";
      this.btnSecondaryAdd.Size = new System.Drawing.Size(23, 23);
      this.btnSecondaryAdd.TabIndex = 41;
      this.btnSecondaryAdd.Tag = "SecondaryChart";
      this.btnSecondaryAdd.Text = "+";
      this.btnSecondaryAdd.UseVisualStyleBackColor = true;
      this.btnSecondaryAdd.Click += new System.EventHandler(this.btnAdd_Click);
      // 
      // lbSecondaryChart
      // 
      this.lbSecondaryChart.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.lbSecondaryChart.ContextMenuStrip = this.contextAxes;
      this.lbSecondaryChart.FormattingEnabled = true;
      this.lbSecondaryChart.IntegralHeight = false;
      this.lbSecondaryChart.Location = new System.Drawing.Point(0, 3);
      this.lbSecondaryChart.Name = "lbSecondaryChart";
      this.lbSecondaryChart.Size = new System.Drawing.Size(135, 92);
      this.lbSecondaryChart.TabIndex = 40;
      this.lbSecondaryChart.Tag = "SecondaryChart";
      this.lbSecondaryChart.SelectedIndexChanged += new System.EventHandler(this.lbSecondaryChart_SelectedIndexChanged);
      this.lbSecondaryChart.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ListBoxRightClickSelect);
      this.lbSecondaryChart.MouseEnter += new System.EventHandler(this.SetAxesContextMenuTag);
      // 
      // tbChannels
      // 
      this.tbChannels.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
      this.tbChannels.AutoSize = true;
      this.tbChannels.ColumnCount = 1;
      this.tbChannels.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tbChannels.Controls.Add(this.pnlSecondaryChart, 0, 2);
      this.tbChannels.Controls.Add(this.pnlPrimaryChart, 0, 0);
      this.tbChannels.Controls.Add(this.pnlChannels, 0, 1);
      this.tbChannels.Location = new System.Drawing.Point(819, 29);
      this.tbChannels.Margin = new System.Windows.Forms.Padding(0);
      this.tbChannels.Name = "tbChannels";
      this.tbChannels.RowCount = 3;
      this.tbChannels.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 116F));
      this.tbChannels.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tbChannels.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 116F));
      this.tbChannels.Size = new System.Drawing.Size(160, 615);
      this.tbChannels.TabIndex = 45;
      // 
      // pnlSecondaryChart
      // 
      this.pnlSecondaryChart.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.pnlSecondaryChart.AutoSize = true;
      this.pnlSecondaryChart.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.pnlSecondaryChart.Controls.Add(this.btnSecondaryAdd);
      this.pnlSecondaryChart.Controls.Add(this.btnSecondaryRemove);
      this.pnlSecondaryChart.Controls.Add(this.lbSecondaryChart);
      this.pnlSecondaryChart.Controls.Add(this.lblSecondaryAxis);
      this.pnlSecondaryChart.Location = new System.Drawing.Point(0, 499);
      this.pnlSecondaryChart.Margin = new System.Windows.Forms.Padding(0);
      this.pnlSecondaryChart.Name = "pnlSecondaryChart";
      this.pnlSecondaryChart.Size = new System.Drawing.Size(160, 116);
      this.pnlSecondaryChart.TabIndex = 47;
      // 
      // pnlPrimaryChart
      // 
      this.pnlPrimaryChart.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.pnlPrimaryChart.AutoSize = true;
      this.pnlPrimaryChart.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.pnlPrimaryChart.Controls.Add(this.lblPrimaryAxis);
      this.pnlPrimaryChart.Controls.Add(this.lbPrimaryChart);
      this.pnlPrimaryChart.Controls.Add(this.btnPrimaryAdd);
      this.pnlPrimaryChart.Controls.Add(this.btnPrimaryRemove);
      this.pnlPrimaryChart.Location = new System.Drawing.Point(0, 0);
      this.pnlPrimaryChart.Margin = new System.Windows.Forms.Padding(0);
      this.pnlPrimaryChart.Name = "pnlPrimaryChart";
      this.pnlPrimaryChart.Size = new System.Drawing.Size(160, 116);
      this.pnlPrimaryChart.TabIndex = 46;
      // 
      // pnlChannels
      // 
      this.pnlChannels.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      this.pnlChannels.AutoSize = true;
      this.pnlChannels.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.pnlChannels.Controls.Add(this.btnSortAlpha);
      this.pnlChannels.Controls.Add(this.btnSortDefault);
      this.pnlChannels.Controls.Add(this.listChannels);
      this.pnlChannels.Location = new System.Drawing.Point(0, 116);
      this.pnlChannels.Margin = new System.Windows.Forms.Padding(0);
      this.pnlChannels.Name = "pnlChannels";
      this.pnlChannels.Size = new System.Drawing.Size(160, 383);
      this.pnlChannels.TabIndex = 48;
      // 
      // btnSortAlpha
      // 
      this.btnSortAlpha.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.btnSortAlpha.Image = GraphResources.SortAZ;
      this.btnSortAlpha.Location = new System.Drawing.Point(137, 23);
      this.btnSortAlpha.Name = "btnSortAlpha";
      this.btnSortAlpha.Size = new System.Drawing.Size(23, 23);
      this.btnSortAlpha.TabIndex = 22;
      this.btnSortAlpha.UseVisualStyleBackColor = true;
      this.btnSortAlpha.Click += new System.EventHandler(this.btnChanSortAlpha_Click);
      // 
      // btnSortDefault
      // 
      this.btnSortDefault.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
      this.btnSortDefault.Image = GraphResources.Sort09;
      this.btnSortDefault.Location = new System.Drawing.Point(137, -1);
      this.btnSortDefault.Name = "btnSortDefault";
      this.btnSortDefault.Size = new System.Drawing.Size(23, 23);
      this.btnSortDefault.TabIndex = 21;
      this.btnSortDefault.UseVisualStyleBackColor = true;
      this.btnSortDefault.Click += new System.EventHandler(this.btnChanSortNum_Click);
      // 
      // listChannels
      // 
      this.listChannels.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      this.listChannels.ContextMenuStrip = this.contextChannels;
      this.listChannels.FormattingEnabled = true;
      this.listChannels.IntegralHeight = false;
      this.listChannels.Location = new System.Drawing.Point(0, 0);
      this.listChannels.Margin = new System.Windows.Forms.Padding(0);
      this.listChannels.Name = "listChannels";
      this.listChannels.Size = new System.Drawing.Size(135, 383);
      this.listChannels.TabIndex = 20;
      this.listChannels.SelectedIndexChanged += new System.EventHandler(this.listChannels_SelectedIndexChanged);
      this.listChannels.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ListBoxRightClickSelect);
      // 
      // contextChannels
      // 
      this.contextChannels.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.addToPrimaryAxisToolStripMenuItem,
        this.addToSecondaryAxisToolStripMenuItem,
        this.toolStripSeparator4,
        this.multiChannelModeToolStripMenuItem1});
      this.contextChannels.Name = "contextChannels";
      this.contextChannels.Size = new System.Drawing.Size(194, 76);
      // 
      // addToPrimaryAxisToolStripMenuItem
      // 
      this.addToPrimaryAxisToolStripMenuItem.Name = "addToPrimaryAxisToolStripMenuItem";
      this.addToPrimaryAxisToolStripMenuItem.Size = new System.Drawing.Size(193, 22);
      this.addToPrimaryAxisToolStripMenuItem.Tag = "PrimaryChart";
      this.addToPrimaryAxisToolStripMenuItem.Text = "Add to Primary Axis";
      this.addToPrimaryAxisToolStripMenuItem.Click += new System.EventHandler(this.btnAdd_Click);
      // 
      // addToSecondaryAxisToolStripMenuItem
      // 
      this.addToSecondaryAxisToolStripMenuItem.Name = "addToSecondaryAxisToolStripMenuItem";
      this.addToSecondaryAxisToolStripMenuItem.Size = new System.Drawing.Size(193, 22);
      this.addToSecondaryAxisToolStripMenuItem.Tag = "SecondaryChart";
      this.addToSecondaryAxisToolStripMenuItem.Text = "Add to Secondary Axis";
      this.addToSecondaryAxisToolStripMenuItem.Click += new System.EventHandler(this.btnAdd_Click);
      // 
      // toolStripSeparator4
      // 
      this.toolStripSeparator4.Name = "toolStripSeparator4";
      this.toolStripSeparator4.Size = new System.Drawing.Size(190, 6);
      // 
      // multiChannelModeToolStripMenuItem1
      // 
      this.multiChannelModeToolStripMenuItem1.Name = "multiChannelModeToolStripMenuItem1";
      this.multiChannelModeToolStripMenuItem1.Size = new System.Drawing.Size(193, 22);
      this.multiChannelModeToolStripMenuItem1.Text = "Multi-Channel Mode";
      this.multiChannelModeToolStripMenuItem1.Click += new System.EventHandler(this.multichannelModeToolStripMenuItem_Click);
      // 
      // contextGraph
      // 
      this.contextGraph.ImageScalingSize = new System.Drawing.Size(20, 20);
      this.contextGraph.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.addMarkerToolStripMenuItem1,
        this.showMarkersToolStripMenuItem1,
        this.drawingDetailToolStripMenuItem});
      this.contextGraph.Name = "contextGraph";
      this.contextGraph.Size = new System.Drawing.Size(152, 70);
      // 
      // addMarkerToolStripMenuItem1
      // 
      this.addMarkerToolStripMenuItem1.Name = "addMarkerToolStripMenuItem1";
      this.addMarkerToolStripMenuItem1.Size = new System.Drawing.Size(151, 22);
      this.addMarkerToolStripMenuItem1.Text = "Add Marker";
      this.addMarkerToolStripMenuItem1.Click += new System.EventHandler(this.AddMarker);
      // 
      // showMarkersToolStripMenuItem1
      // 
      this.showMarkersToolStripMenuItem1.Checked = true;
      this.showMarkersToolStripMenuItem1.CheckState = System.Windows.Forms.CheckState.Checked;
      this.showMarkersToolStripMenuItem1.Name = "showMarkersToolStripMenuItem1";
      this.showMarkersToolStripMenuItem1.Size = new System.Drawing.Size(151, 22);
      this.showMarkersToolStripMenuItem1.Text = "Show Markers";
      this.showMarkersToolStripMenuItem1.Click += new System.EventHandler(this.ToggleMarkers);
      // 
      // drawingDetailToolStripMenuItem
      // 
      this.drawingDetailToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
        this.contextCoarseToolStripMenuItem,
        this.contextMediumToolStripMenuItem,
        this.contextFineToolStripMenuItem});
      this.drawingDetailToolStripMenuItem.Name = "drawingDetailToolStripMenuItem";
      this.drawingDetailToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
      this.drawingDetailToolStripMenuItem.Text = "Drawing Detail";
      // 
      // contextCoarseToolStripMenuItem
      // 
      this.contextCoarseToolStripMenuItem.Name = "contextCoarseToolStripMenuItem";
      this.contextCoarseToolStripMenuItem.Size = new System.Drawing.Size(142, 22);
      this.contextCoarseToolStripMenuItem.Tag = "Coarse";
      this.contextCoarseToolStripMenuItem.Text = "Coarse (Fast)";
      this.contextCoarseToolStripMenuItem.Click += new System.EventHandler(this.SetDrawingMode);
      // 
      // contextMediumToolStripMenuItem
      // 
      this.contextMediumToolStripMenuItem.Checked = true;
      this.contextMediumToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
      this.contextMediumToolStripMenuItem.Name = "contextMediumToolStripMenuItem";
      this.contextMediumToolStripMenuItem.Size = new System.Drawing.Size(142, 22);
      this.contextMediumToolStripMenuItem.Tag = "Medium";
      this.contextMediumToolStripMenuItem.Text = "Medium";
      this.contextMediumToolStripMenuItem.Click += new System.EventHandler(this.SetDrawingMode);
      // 
      // contextFineToolStripMenuItem
      // 
      this.contextFineToolStripMenuItem.Name = "contextFineToolStripMenuItem";
      this.contextFineToolStripMenuItem.Size = new System.Drawing.Size(142, 22);
      this.contextFineToolStripMenuItem.Tag = "Fine";
      this.contextFineToolStripMenuItem.Text = "Fine (Slow)";
      this.contextFineToolStripMenuItem.Click += new System.EventHandler(this.SetDrawingMode);
      // 
      // addMarkerToolStripMenuItem
      // 
      this.addMarkerToolStripMenuItem.Name = "addMarkerToolStripMenuItem";
      this.addMarkerToolStripMenuItem.Size = new System.Drawing.Size(32, 19);
      // 
      // markerKeyPromptPanel
      // 
      this.markerKeyPromptPanel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      this.markerKeyPromptPanel.BackColor = System.Drawing.SystemColors.ControlDark;
      this.markerKeyPromptPanel.Controls.Add(this.label2);
      this.markerKeyPromptPanel.Location = new System.Drawing.Point(197, 337);
      this.markerKeyPromptPanel.Name = "markerKeyPromptPanel";
      this.markerKeyPromptPanel.Size = new System.Drawing.Size(432, 25);
      this.markerKeyPromptPanel.TabIndex = 46;
      // 
      // label2
      // 
      this.label2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.label2.Location = new System.Drawing.Point(0, 0);
      this.label2.Name = "label2";
      this.label2.Size = new System.Drawing.Size(432, 25);
      this.label2.TabIndex = 2;
      this.label2.Text = "Press any alphanumeric key to set a marker";
      this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // chartData
      // 
      this.chartData.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
      chartArea1.AxisX.IsLabelAutoFit = false;
      chartArea1.AxisX.IsMarginVisible = false;
      chartArea1.AxisX.IsStartedFromZero = false;
      chartArea1.AxisX.LabelAutoFitMaxFontSize = 12;
      chartArea1.AxisX.LabelAutoFitMinFontSize = 10;
      chartArea1.AxisX.LabelAutoFitStyle = System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep30 | System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep45 | System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep90;
      chartArea1.AxisX.LabelStyle.Angle = -45;
      chartArea1.AxisX.LabelStyle.Format = "#";
      chartArea1.AxisX.MajorGrid.Enabled = false;
      chartArea1.AxisX.MajorGrid.LineColor = System.Drawing.Color.Silver;
      chartArea1.AxisX.Title = "Time";
      chartArea1.AxisX2.IsLabelAutoFit = false;
      chartArea1.AxisX2.LabelAutoFitMaxFontSize = 12;
      chartArea1.AxisX2.LabelAutoFitMinFontSize = 10;
      chartArea1.AxisX2.LabelAutoFitStyle = System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep30 | System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep45 | System.Windows.Forms.DataVisualization.Charting.LabelAutoFitStyles.LabelsAngleStep90;
      chartArea1.AxisY.IsLabelAutoFit = false;
      chartArea1.AxisY.LabelStyle.Format = "##.####";
      chartArea1.AxisY.LabelStyle.TruncatedLabels = true;
      chartArea1.AxisY.MajorGrid.LineColor = System.Drawing.Color.DarkGray;
      chartArea1.AxisY.MajorGrid.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dot;
      chartArea1.AxisY2.IsLabelAutoFit = false;
      chartArea1.AxisY2.LabelStyle.Format = "##.####";
      chartArea1.AxisY2.LabelStyle.TruncatedLabels = true;
      chartArea1.AxisY2.MajorGrid.LineColor = System.Drawing.Color.Silver;
      chartArea1.AxisY2.MajorGrid.LineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Dot;
      chartArea1.Name = "ChartArea1";
      this.chartData.ChartAreas.Add(chartArea1);
      this.chartData.ContextMenuStrip = this.contextGraph;
      this.chartData.Cursor = System.Windows.Forms.Cursors.Hand;
      legend1.Name = "LegendPrimary";
      this.chartData.Legends.Add(legend1);
      this.chartData.Location = new System.Drawing.Point(13, 29);
      this.chartData.Margin = new System.Windows.Forms.Padding(4);
      this.chartData.Name = "chartData";
      this.chartData.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.None;
      this.chartData.PaletteCustomColors = new System.Drawing.Color[] {
        System.Drawing.Color.FromArgb(31, 120, 180),
        System.Drawing.Color.FromArgb(21, 160, 44),
        System.Drawing.Color.FromArgb(227, 26, 28),
        System.Drawing.Color.FromArgb(255, 127, 0),
        System.Drawing.Color.FromArgb(106, 61, 154),
        System.Drawing.Color.FromArgb(166, 206, 227),
        System.Drawing.Color.FromArgb(178, 223, 138),
        System.Drawing.Color.FromArgb(251, 154, 153),
        System.Drawing.Color.FromArgb(253, 191, 111),
        System.Drawing.Color.FromArgb(202, 178, 214)};
      series1.ChartArea = "ChartArea1";
      series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine;
      series1.Legend = "LegendPrimary";
      series1.Name = "Series1";
      series1.YValuesPerPoint = 3;
      this.chartData.Series.Add(series1);
      this.chartData.Size = new System.Drawing.Size(797, 596);
      this.chartData.TabIndex = 20;
      this.chartData.Text = "chart1";
      title1.Name = "Title1";
      title1.Text = "Test";
      title1.Visible = false;
      this.chartData.Titles.Add(title1);
      // 
      // selectedDataToolStripMenuItem
      // 
      this.selectedDataToolStripMenuItem.Name = "selectedDataToolStripMenuItem";
      this.selectedDataToolStripMenuItem.Size = new System.Drawing.Size(185, 22);
      this.selectedDataToolStripMenuItem.Text = "Selected Data";
      this.selectedDataToolStripMenuItem.Click += new System.EventHandler(this.selectedDataToolStripMenuItem_Click);
      // 
      // toolStripSeparator1
      // 
      this.toolStripSeparator1.Name = "toolStripSeparator1";
      this.toolStripSeparator1.Size = new System.Drawing.Size(182, 6);
      // 
      // Graph
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(984, 682);
      this.Controls.Add(this.tbChannels);
      this.Controls.Add(this.menuStrip1);
      this.Controls.Add(this.statusStrip1);
      this.Controls.Add(this.picSampleFg);
      this.Controls.Add(this.picSampleBg);
      this.Controls.Add(this.chartData);
      this.Controls.Add(this.markerKeyPromptPanel);
      this.Name = "Graph";
      this.Text = "Graph";
      this.Load += new System.EventHandler(this.Graph_Load);
      ((System.ComponentModel.ISupportInitialize)(this.picSampleFg)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.picSampleBg)).EndInit();
      this.statusStrip1.ResumeLayout(false);
      this.statusStrip1.PerformLayout();
      this.menuStrip1.ResumeLayout(false);
      this.menuStrip1.PerformLayout();
      this.contextAxes.ResumeLayout(false);
      this.tbChannels.ResumeLayout(false);
      this.tbChannels.PerformLayout();
      this.pnlSecondaryChart.ResumeLayout(false);
      this.pnlPrimaryChart.ResumeLayout(false);
      this.pnlPrimaryChart.PerformLayout();
      this.pnlChannels.ResumeLayout(false);
      this.contextChannels.ResumeLayout(false);
      this.contextGraph.ResumeLayout(false);
      this.markerKeyPromptPanel.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.chartData)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    private System.Windows.Forms.PictureBox picSampleFg;
    private ExpeDataChart chartData;
    private System.Windows.Forms.PictureBox picSampleBg;
    private System.Windows.Forms.StatusStrip statusStrip1;
    private System.Windows.Forms.ToolStripStatusLabel txtSampleCount;
    private System.Windows.Forms.ToolStripStatusLabel txtSampleTime;
    private System.Windows.Forms.ToolStripStatusLabel txtSampleNumber;
    private System.Windows.Forms.ToolStripStatusLabel txtSampleValue;
    private System.Windows.Forms.MenuStrip menuStrip1;
    private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem viewToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem showMarkersToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem closeToolStripMenuItem;
    private System.Windows.Forms.ListBox lbPrimaryChart;
    private System.Windows.Forms.Button btnPrimaryAdd;
    private System.Windows.Forms.Button btnPrimaryRemove;
    private System.Windows.Forms.Label lblPrimaryAxis;
    private System.Windows.Forms.Label lblSecondaryAxis;
    private System.Windows.Forms.Button btnSecondaryRemove;
    private System.Windows.Forms.Button btnSecondaryAdd;
    private System.Windows.Forms.ListBox lbSecondaryChart;
    private System.Windows.Forms.ToolStripMenuItem fixedAxesToolStripMenuItem;
    /// <summary>
    /// Three rows: primary axis panel, channel list, secondary axis panel.
    /// ToggleMultiChannelComponents resizes rows 0 and 2 by index.
    /// </summary>
    private System.Windows.Forms.TableLayoutPanel tbChannels;
    private System.Windows.Forms.Panel pnlPrimaryChart;
    private System.Windows.Forms.Panel pnlSecondaryChart;
    private System.Windows.Forms.ToolStripStatusLabel txtActiveChannel;
    private System.Windows.Forms.ToolStripMenuItem multichannelModeToolStripMenuItem;
    private System.Windows.Forms.Panel pnlChannels;
    private System.Windows.Forms.Button btnSortAlpha;
    private System.Windows.Forms.Button btnSortDefault;
    private System.Windows.Forms.ListBox listChannels;
    private System.Windows.Forms.ContextMenuStrip contextGraph;
    private System.Windows.Forms.ToolStripMenuItem addMarkerToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem addMarkerToolStripMenuItem1;
    private System.Windows.Forms.Panel markerKeyPromptPanel;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.ToolStripMenuItem drawingModeToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem viewCoarseToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem viewMediumToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem viewFineToolStripMenuItem;
    private System.Windows.Forms.ContextMenuStrip contextChannels;
    private System.Windows.Forms.ToolStripMenuItem addToPrimaryAxisToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem addToSecondaryAxisToolStripMenuItem;
    /// <summary>
    /// Shared by both axis lists; its Tag says which list the Remove item acts on.
    /// </summary>
    private System.Windows.Forms.ContextMenuStrip contextAxes;
    private System.Windows.Forms.ToolStripMenuItem removeToolStripMenuItem;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
    private System.Windows.Forms.ToolStripMenuItem multiChannelModeToolStripMenuItem1;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
    private System.Windows.Forms.ToolStripMenuItem showMarkersToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem drawingDetailToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem contextCoarseToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem contextMediumToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem contextFineToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem selectionModeToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem highlightToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem zoomToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem highlightsToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem toggleToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem redToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem greenToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem blueToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem yellowToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem orangeToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem purpleToolStripMenuItem;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
    private System.Windows.Forms.ToolStripMenuItem allToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem noneToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem clearToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem redToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem greenToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem blueToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem yellowToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem orangeToolStripMenuItem1;
    private System.Windows.Forms.ToolStripMenuItem purpleToolStripMenuItem1;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
    private System.Windows.Forms.ToolStripMenuItem allToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem colorToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem highlightColorRed;
    private System.Windows.Forms.ToolStripMenuItem highlightColorGreen;
    private System.Windows.Forms.ToolStripMenuItem highlightColorBlue;
    private System.Windows.Forms.ToolStripMenuItem highlightColorYellow;
    private System.Windows.Forms.ToolStripMenuItem highlightColorPurple;
    private System.Windows.Forms.ToolStripMenuItem highlightColorOrange;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
    private System.Windows.Forms.ToolStripMenuItem addMarkerToolStripMenuItem2;
    private System.Windows.Forms.ToolStripMenuItem selectToolStripMenuItem;
    private System.Windows.Forms.ToolStripMenuItem selectedDataToolStripMenuItem;
    private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
    #endregion
  }
}
