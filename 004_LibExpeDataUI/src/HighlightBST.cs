using System;
using System.Collections.Generic;
using System.Drawing;

namespace LibExpeDataUI {
    /// <summary>
    /// Custom BST that logically wraps comparing HighlightKeys.
    /// This implementation allows duplicate start times for highlights.
    /// </summary>
    class HighlightBST : BST<HighlightKey, HighlightValue> {

        //This override is used to continue a search even when the "low" entry is found.
        protected override void Keys(Node x, Queue<HighlightKey> queue, HighlightKey lo, HighlightKey hi) {
            // Keys compare by Start only, so equal starts compare as 0 and both subtrees may hold
            // matches.
            if (x == null) return;
            int cmplo = lo.CompareTo(x.Key);
            int cmphi = hi.CompareTo(x.Key);
            // Descends left when lo is at or below this key, so a duplicate start placed
            // left of an equal key is reached here.
            if (cmplo <= 0) Keys(x.Left, queue, lo, hi);
            // Inclusive at both ends: a key whose Start equals lo or hi is returned.
            if (cmplo <= 0 && cmphi >= 0) queue.Enqueue(x.Key);
            if (cmphi >= 0) Keys(x.Right, queue, lo, hi);
        }

        /// <summary>
        /// Returns an enumerable of HighlightKeys that will contain all highlights that land between start and end,
        /// and are of color color.
        /// </summary>
        public IEnumerable<HighlightKey> Keys(long start, long end, Color color) {
            Queue<HighlightKey> result = new Queue<HighlightKey>();
            // End values of these probe keys are ignored by CompareTo; only start and end act as
            // Start bounds, both inclusive.
            foreach(var key in Keys(new HighlightKey(start, start+1), new HighlightKey(end, end+1))) {
                // Filters by exact Color equality, so a named color and the same ARGB value built
                // another way do not match.
                if (Get(key).Color == color) result.Enqueue(key);
            }
            return result;
        }
    }
    
    /// <summary>
    /// Keys which uses the start time of the highlight rather than an ID as it's comparator
    /// </summary>
    class HighlightKey : IComparable<HighlightKey> {
        public long Start, End;

        public HighlightKey(long s, long e) {
            Start = s; End = e;
        }

        public int CompareTo(HighlightKey other) {
            // Subtracting can overflow for starts far apart in sign (near long.MinValue and
            // long.MaxValue), giving the wrong sign.
            long cmp = Start - other.Start;
            if (cmp > 0) return 1;
            if (cmp < 0) return -1;
            return 0;
        }
    }

    /// <summary>
    /// Holds the color of a highlight
    /// </summary>
    class HighlightValue {
        public Color Color;

        public HighlightValue(Color c) {
            Color = c;
        }
    }
}
