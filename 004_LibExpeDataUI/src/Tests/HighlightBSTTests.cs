/*
 * Checks HighlightBST range queries and key-object lookups on small trees. Tree puts the given
 * (start, end, colour) highlights in order, so the insertion order shapes the tree. Keys is
 * queried both between two HighlightKey bounds and by start range and colour.
 */
using System.Drawing;
using System.Linq;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace LibExpeDataUI.Tests {
    [TestClass]
    public class HighlightBSTTests {

        static HighlightBST Tree(params (long start, long end, Color color)[] highlights) {
            var tree = new HighlightBST();
            foreach (var h in highlights) tree.Put(new HighlightKey(h.start, h.end), new HighlightValue(h.color));
            return tree;
        }

        [TestMethod]
        public void Keys_ReturnsStartsInRangeInOrder_IncludingDuplicateStarts() {
            var tree = Tree((50, 60, Color.Yellow), (10, 20, Color.Yellow), (50, 55, Color.Red), (90, 95, Color.Yellow), (30, 40, Color.Yellow));
            // The range 10..60 returns both highlights that start at 50 and leaves out 90.
            var keys = tree.Keys(new HighlightKey(10, 11), new HighlightKey(60, 61)).ToArray();
            CollectionAssert.AreEqual(new long[] { 10, 30, 50, 50 }, keys.Select(k => k.Start).ToArray());
            // The colour filter keeps only the yellow highlights of the range.
            CollectionAssert.AreEqual(new long[] { 10, 30, 50 }, tree.Keys(0, 60, Color.Yellow).Select(k => k.Start).ToArray());
            // A range ending on a shared start holds every highlight of that start.
            CollectionAssert.AreEqual(new long[] { 50 }, tree.Keys(0, 50, Color.Red).Select(k => k.Start).ToArray());
        }

        [TestMethod]
        public void GetAndDelete_ActOnTheKeyObjectAmongEqualStarts() {
            var tree = Tree((50, 60, Color.Yellow), (20, 30, Color.Yellow), (50, 55, Color.Red), (70, 80, Color.Yellow));
            // The only red highlight, taken as the very key object stored in the tree.
            var red = tree.Keys(0, 100, Color.Red).Single();
            Assert.AreEqual(Color.Red, tree.Get(red).Color);

            // Passing the stored key object removes the red entry and not the yellow one that
            // shares its start, because Find prefers the same object among equal keys.
            tree.Delete(red);
            Assert.AreEqual(0, tree.Keys(0, 100, Color.Red).Count());
            CollectionAssert.AreEqual(new long[] { 20, 50, 70 }, tree.Keys(0, 100, Color.Yellow).Select(k => k.Start).ToArray());

            // Now the only highlight at 50 is yellow, and deleting it leaves 20 and 70.
            tree.Delete(tree.Keys(0, 100, Color.Yellow).First(k => k.Start == 50));
            CollectionAssert.AreEqual(new long[] { 20, 70 }, tree.Keys(0, 100, Color.Yellow).Select(k => k.Start).ToArray());

            tree.Empty();
            // Empty drops the root, so no range returns anything.
            Assert.AreEqual(0, tree.Keys(new HighlightKey(0, 1), new HighlightKey(100, 101)).Count());
        }
    }
}
