using Microsoft.VisualStudio.TestTools.UnitTesting;
using System.Linq;

namespace LibExpeDataUI.Tests {
    [TestClass]
    public class GraphTests {

        [TestMethod]
        public void NormalizeChannel_Test() {
            //Don't change this one
            Assert.AreEqual("CommMS", Graph.NormalizeChannel("CommMS"));

            //This one has to pad with leading zeros to work correctly
            Assert.AreEqual("Access_0001", Graph.NormalizeChannel("Access_1"));
            // Padding to four digits makes string ordering match numeric ordering, so 10 sorts
            // after 9.
            Assert.AreEqual("Access_0010", Graph.NormalizeChannel("Access_10"));
            Assert.AreEqual("Access_0016", Graph.NormalizeChannel("Access_16"));

            //This one has to mark single letters with two letters to distinguish the end of
            //the string from just adding a letter earlier (AA < B)
            Assert.AreEqual("O2_AAAA", Graph.NormalizeChannel("O2_A"));
            // Two-letter suffixes stay as they are; only single letters are widened.
            Assert.AreEqual("O2_AZ", Graph.NormalizeChannel("O2_AZ"));
            // B becomes AAAB so it still sorts after AAAA (A) and before two-letter suffixes
            // starting with B.
            Assert.AreEqual("Set_SubFlow_AAAB", Graph.NormalizeChannel("Set_SubFlow_B"));
        }
    }
}
