/*
 * Writes a 100-sample, one-channel file whose values equal their index and shows it on an
 * 800-pixel ExpeDataChart. It then checks highlights through the X-axis strip lines the chart
 * draws: same-colour merging, hiding by colour and clearing by colour. At the end it narrows the
 * chart and checks that the line series is rebuilt.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms.DataVisualization.Charting;
using LibExpeData;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace LibExpeDataUI.Tests {
    [TestClass]
    public class ExpeDataChartTests {

        [TestMethod]
        public void Highlights_SameColourMerges_DrawnWhileEnabled_ClearedByColour() {
            string file = Path.Combine(Path.GetTempPath(), "chart-" + System.Guid.NewGuid() + ".exp");
            using (var writer = new ExpeDataWriter()) {
                writer.SetFileInfo(file);
                writer.SampleInterval = 1;
                writer.WriteChannel("A", "", "");
                writer.Initialize();
                for (int s = 0; s < 100; s++) { writer.NewSample(); writer.WriteSample(0, s); }
                writer.End();
            }
            using (var reader = ExpeDataReader.FromFile(file)) {
                var chart = new ExpeDataChart { Width = 800 };
                chart.ChartAreas.Add(new ChartArea());
                chart.SetExpeDataFile(reader);
                // Shows channel 0, named "A", over samples 0 to 99.
                chart.UpdateChart(new List<ExpeDataChart.GraphChannel> { new ExpeDataChart.GraphChannel { Index = 0, Name = "A" } }, 0, 99);
                // Redraws before reading, so the strip lines match the current highlights. Each is
                // written as colour, start and width.
                System.Func<string[]> strips = () => {
                    chart.UpdateChart();
                    return chart.ChartAreas[0].AxisX.StripLines.Select(s => $"{s.BackColor.Name} {s.IntervalOffset}+{s.StripWidth}").ToArray();
                };

                chart.AddHighlight(10, 20, Color.Yellow);
                // A same-coloured highlight over the start of another takes it in.
                chart.AddHighlight(5, 12, Color.Yellow);
                chart.AddHighlight(40, 50, Color.Red);
                // Yellow 10..20 merged with 5..12 spans 5..20, a width of 15. Red 40..50 keeps a
                // width of 10.
                CollectionAssert.AreEqual(new[] { "Yellow 5+15", "Red 40+10" }, strips());

                chart.SetHighlightEnable(Color.Yellow, false);
                // A disabled colour draws no strip but is kept, since enabling it again brings
                // yellow back.
                CollectionAssert.AreEqual(new[] { "Red 40+10" }, strips());
                chart.SetHighlightEnable(Color.Yellow, true);
                chart.ClearHighlight(Color.Red);
                CollectionAssert.AreEqual(new[] { "Yellow 5+15" }, strips());

                // A narrower chart draws every 4th sample; the mouse leaving it rebuilds the line.
                chart.Width = 20;
                // Calls the handler directly to trigger the rebuild at the new width.
                chart.SampleMouseLeave(chart, System.EventArgs.Empty);
                // The rebuilt chart holds one series named after the channel.
                CollectionAssert.AreEqual(new[] { "A" }, chart.Series.Select(s => s.Name).ToArray());
            }
        }
    }
}
