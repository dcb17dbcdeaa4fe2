/*
 * Checks three LibDataAnalysis helpers on small hand-built arrays: intake around an event, scoring
 * of RFID tags, and a sliding standard deviation.
 */
using System.Collections.Generic;
using LibDataAnalysis;
using LibDataAnalysis.PritaRix;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace LibDataAnalysis.Tests
{
    [TestClass]
    public class LibDataAnalysisTests
    {
        [TestMethod]
        public void CalculatePreAndPostEventData_MeasuresIntakeBetweenTheMostLevelSections()
        {
            var data = new float[40];
            for (var i = 0; i < 20; i++) data[i] = 12f;
            for (var i = 10; i < 14; i++) data[i] = i % 2 == 0 ? 14f : 10f;   // disturbed part of the pre window
            for (var i = 20; i < 30; i++) data[i] = 11f + i % 3;               // the event
            for (var i = 30; i < 40; i++) data[i] = 9.5f;

            var e = IntakeAnalysis.CalculatePreAndPostEventData(data, 20, 30, 10, 5);

            // 14 is the first sample after the disturbed stretch 10..13 of the pre-event window.
            Assert.AreEqual(14f, e.pre_index);
            Assert.AreEqual(12f, e.pre_mass, 1e-5f);
            Assert.AreEqual(9.5f, e.post_mass, 1e-5f);
            // 12 before minus 9.5 after gives 2.5.
            Assert.AreEqual(2.5f, e.total_intake, 1e-5f);
        }

        [TestMethod]
        public void Detected_RFID_ScoresEachTagSeenInTheEvent()
        {
            var rfid = new List<float> { 0, 0, 7, 7, 7, 0, 0, 0 };

            var found = RFIDAnalysis.Detected_RFID(rfid, 2, 6);

            Assert.AreEqual(1, found.Count);
            Assert.AreEqual(0.875, found[7], 1e-9);   // 0.5 + 3 samples × 0.5 / 4
        }

        [TestMethod]
        public void CalculateSlidingSD_CentresTheWindowAndCopiesItToTheEdges()
        {
            var sd = Stats.CalculateSlidingSD(new float[] { 1, 5, 1, 1, 1, 1 }, 3);

            // Uses the n - 1 divisor: the mean is 7/3, the variance is (16/9 + 64/9 + 16/9) / 2 =
            // 16/3, and its root is 2.3094.
            var s = 2.3094f;   // SD of 1, 5, 1
            // A window centred on index 2 (5, 1, 1) still gives s, while windows at 3 and 4 see
            // only ones and give 0. Indices 0 and 5 copy their neighbours.
            CollectionAssert.AreEqual(new[] { s, s, s, 0f, 0f, 0f }, sd,
                Comparer<float>.Create((a, b) => System.Math.Abs(a - b) < 1e-4f ? 0 : a.CompareTo(b)));
        }
    }
}
