/*
 * Exercises MathUtils. The ceiling, floor and round tests feed the same thirteen input and
 * precision pairs in the same order, so their results can be compared row by row, and a last test
 * checks OrderOfMagnitude on values a power of ten apart. Every assertion allows a 0.0001
 * tolerance.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace LibExpeDataUI.Tests {
    [TestClass]
    public class MathUtilsTests {

        [TestMethod]
        public void CeilingToPrecision_Success_Test() {
            Assert.AreEqual(0.00409, MathUtils.CeilingToPrecision(0.004081, .00001), 0.0001);
            Assert.AreEqual(0.9472, MathUtils.CeilingToPrecision(0.94713, .0001), 0.0001);
            Assert.AreEqual(0.863, MathUtils.CeilingToPrecision(0.86234, .001), 0.0001);
            Assert.AreEqual(0.13, MathUtils.CeilingToPrecision(0.1287, .01), 0.0001);
            Assert.AreEqual(0.8, MathUtils.CeilingToPrecision(0.75, .1), 0.0001);
            Assert.AreEqual(5, MathUtils.CeilingToPrecision(4.87, 1), 0.0001);
            Assert.AreEqual(80, MathUtils.CeilingToPrecision(75, 10), 0.0001);
            // The step is 100, so 75 / 100 = 0.75 ceils to 1 and comes back as 100.
            Assert.AreEqual(100, MathUtils.CeilingToPrecision(75, 100), 0.0001);
            Assert.AreEqual(685000, MathUtils.CeilingToPrecision(684651, 1000), 0.0001);
            Assert.AreEqual(240000, MathUtils.CeilingToPrecision(238489, 10000), 0.0001);
            Assert.AreEqual(2000000, MathUtils.CeilingToPrecision(1982134, 100000), 0.0001);
            // Precision 0.5 has magnitude 0.1, so the grid is tenths, not halves: 7.5 ceils to 8,
            // giving 0.8.
            Assert.AreEqual(0.8, MathUtils.CeilingToPrecision(0.75, 0.5), 0.0001);
            // A precision larger than the input pushes it up to one whole step: 1500 / 10000 =
            // 0.15, ceiling 1, result 10000.
            Assert.AreEqual(10000, MathUtils.CeilingToPrecision(1500, 10000), 0.0001);
        }

        [TestMethod]
        public void FloorToPrecision_Success_Test() {
            Assert.AreEqual(0.00408, MathUtils.FloorToPrecision(0.004081, .00001), 0.0001);
            Assert.AreEqual(0.9471, MathUtils.FloorToPrecision(0.94713, .0001), 0.0001);
            Assert.AreEqual(0.862, MathUtils.FloorToPrecision(0.86234, .001), 0.0001);
            Assert.AreEqual(0.12, MathUtils.FloorToPrecision(0.1287, .01), 0.0001);
            Assert.AreEqual(0.7, MathUtils.FloorToPrecision(0.75, .1), 0.0001);
            Assert.AreEqual(4, MathUtils.FloorToPrecision(4.87, 1), 0.0001);
            Assert.AreEqual(70, MathUtils.FloorToPrecision(75, 10), 0.0001);
            // 75 / 100 = 0.75 floors to 0, so the value collapses to zero.
            Assert.AreEqual(0, MathUtils.FloorToPrecision(75, 100), 0.0001);
            Assert.AreEqual(684000, MathUtils.FloorToPrecision(684651, 1000), 0.0001);
            Assert.AreEqual(230000, MathUtils.FloorToPrecision(238489, 10000), 0.0001);
            Assert.AreEqual(1900000, MathUtils.FloorToPrecision(1982134, 100000), 0.0001);
            // Same tenths grid as the ceiling case: 7.5 floors to 7, giving 0.7.
            Assert.AreEqual(0.7, MathUtils.FloorToPrecision(0.75, 0.5), 0.0001);
            Assert.AreEqual(0, MathUtils.FloorToPrecision(1500, 10000), 0.0001);
        }

        [TestMethod]
        public void RoundToPrecision_Success_Test() {
            // 0.004081 / 0.00001 = 408.1 rounds to 408, so round matches floor here rather than
            // ceiling.
            Assert.AreEqual(0.00408, MathUtils.RoundToPrecision(0.004081, .00001), 0.0001);
            Assert.AreEqual(0.9471, MathUtils.RoundToPrecision(0.94713, .0001), 0.0001);
            Assert.AreEqual(0.862, MathUtils.RoundToPrecision(0.86234, .001), 0.0001);
            // 0.1287 / 0.01 = 12.87 rounds to 13, so round matches ceiling here but not floor.
            Assert.AreEqual(0.13, MathUtils.RoundToPrecision(0.1287, .01), 0.0001);
            Assert.AreEqual(0.8, MathUtils.RoundToPrecision(0.75, .1), 0.0001);
            Assert.AreEqual(5, MathUtils.RoundToPrecision(4.87, 1), 0.0001);
            Assert.AreEqual(80, MathUtils.RoundToPrecision(75, 10), 0.0001);
            Assert.AreEqual(100, MathUtils.RoundToPrecision(75, 100), 0.0001);
            Assert.AreEqual(685000, MathUtils.RoundToPrecision(684651, 1000), 0.0001);
            Assert.AreEqual(240000, MathUtils.RoundToPrecision(238489, 10000), 0.0001);
            Assert.AreEqual(2000000, MathUtils.RoundToPrecision(1982134, 100000), 0.0001);
            Assert.AreEqual(0.8, MathUtils.RoundToPrecision(0.75, 0.5), 0.0001);
            // 1500 / 10000 = 0.15 rounds to 0, so this row matches floor, not ceiling.
            Assert.AreEqual(0, MathUtils.RoundToPrecision(1500, 10000), 0.0001);
        }

        [TestMethod]
        public void OrderOfMagnitude_Test() {
            // Log10 of 0.08 is about -1.1, which floors to -2, so the magnitude is 0.01.
            Assert.AreEqual(0.01, MathUtils.OrderOfMagnitude(0.08), 0.0001);
            Assert.AreEqual(0.1, MathUtils.OrderOfMagnitude(0.8), 0.0001);
            Assert.AreEqual(1, MathUtils.OrderOfMagnitude(8), 0.0001);
            Assert.AreEqual(10, MathUtils.OrderOfMagnitude(80), 0.0001);
            Assert.AreEqual(100, MathUtils.OrderOfMagnitude(800), 0.0001);
        }
    }
}
