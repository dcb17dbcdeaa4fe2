using System.Collections.Generic;
using LibDataAnalysis;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace LibDataAnalysis.Tests
{
    [TestClass]
    public class DataAnalysisCppTests
    {
        // A raw habitat scale trace (habitat 200 g): runs of 100 samples with a ±0.02 g jitter
        // (stable), separated by 20 samples swinging ±1 g (unstable).
        static float[] Trace()
        {
            var d = new List<float>();
            void Run(float level, float swing, int n)
            {
                for (var i = 0; i < n; i++) d.Add(level + (i % 2 == 0 ? swing : -swing));
            }
            Run(50f, 0.02f, 100);     //   0..99  stable but below the habitat range
            Run(225f, 1f, 20);        // 100..119 unstable at animal level
            Run(200f, 0.02f, 100);    // 120..219 empty habitat
            Run(212f, 1f, 20);
            Run(225f, 0.02f, 100);    // 240..339 animal of 25 g
            Run(212f, 1f, 20);
            Run(200.5f, 0.02f, 100);  // 360..459 empty habitat, drifted
            Run(212f, 1f, 20);
            Run(227.5f, 0.02f, 100);  // 480..579 animal of 27 g
            Run(212f, 1f, 20);
            Run(200.5f, 0.02f, 100);  // 600..699 empty habitat
            Run(260.5f, 0.02f, 100);  // 700..799 60 g straight after, an outlier (median 27, z 0.5)
            return d.ToArray();
        }

        // Arguments as Interpret_bodyMass3 passes its defaults.
        static float[] Analyze(bool extrapolate) =>
            DataAnalysisCpp.AnalyzeBodyMass(Trace(), 0.5f, 15, 0.00001f, 0.1f, 100f, 2000f, 10f, 1500f, extrapolate);

        [TestMethod]
        public void AnalyzeBodyMass_KeepsStableWeighingsAboveTheHabitatAndInterpolatesBetween()
        {
            var mass = Analyze(false);

            Assert.AreEqual(800, mass.Length);
            Assert.AreEqual(0f, mass[50]);     // out of the habitat range
            Assert.AreEqual(0f, mass[110]);    // unstable
            Assert.AreEqual(25f, mass[290], 0.01f);
            Assert.AreEqual(26f, mass[409], 0.05f);  // halfway between the two weighings
            Assert.AreEqual(27f, mass[530], 0.01f);
            Assert.AreEqual(0f, mass[650]);    // after the last weighing, not extrapolated
            Assert.AreEqual(0f, mass[770]);    // outlier
        }

        [TestMethod]
        public void AnalyzeBodyMass_ExtrapolateHoldsTheFirstAndLastWeighing()
        {
            var mass = Analyze(true);

            Assert.AreEqual(25f, mass[0], 0.01f);
            Assert.AreEqual(27f, mass[799], 0.01f);
        }
    }
}
