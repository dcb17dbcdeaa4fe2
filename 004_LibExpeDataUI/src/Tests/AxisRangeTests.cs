/*
 * Checks AxisRange.FromValues against hand-picked data sets by comparing the produced Minimum and
 * Maximum to expected bounds within a small tolerance.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;
using System.Collections.Generic;

namespace LibExpeDataUI.Tests {
    [TestClass]
    public class AxisRangeTests {

        /// <summary>
        /// Test that we can get good ranges for some easy values.
        /// </summary>
        [TestMethod]
        public void FromValues_Test() {
            AssertAxisRange(new double[] { 0, 1, 2, 3, 4 }, -1, 5);
            AssertAxisRange(new double[] { 0.2, 0.3, 0.4, 0.8 }, 0.1, 0.9);
            AssertAxisRange(new double[] { 93.3487, 93.3489, 93.3491, 93.3492 }, 93.3486, 93.3493);
            AssertAxisRange(new double[] { 15008, 15150, 15876, 15999 }, 15000, 16000);
            // Input whose values are all equal still yields a range of nonzero width, here half a
            // unit either side of the value.
            AssertAxisRange(new double[] { 1, 1, 1, 1 }, 0.5, 1.5);
        }

        /// <summary>
        /// Both bounds use the same delta, and the default of 0.000001 is small enough to separate
        /// the 93.3486 and 93.3493 expectations, whose steps are 0.0001.
        /// </summary>
        private void AssertAxisRange(IEnumerable<double> values, double min, double max, double delta = 0.000001) {
            AxisRange range = AxisRange.FromValues(values);

            Assert.AreEqual(min, range.Minimum, delta, "Minimum range is incorrect");
            Assert.AreEqual(max, range.Maximum, delta, "Maximum range is incorrect");
        } 
    }
}
