using System;
using System.Collections.Generic;

namespace LibExpeDataUI {
    /// <summary>
    /// Unbalanced binary search tree ordered by K. Equal keys are allowed: a key that compares
    /// equal to a node's key goes to its right, so HighlightBST can hold several highlights that
    /// start on the same sample.
    /// </summary>
    class BST<K, V> where K : IComparable<K> {
        protected class Node {
            public K Key;
            public V Value;
            public Node Left, Right;

            public Node(K key, V value) {
                Key = key; Value = value;
            }
        }

        private Node _root;

        /// <summary>
        /// Removes every entry.
        /// </summary>
        public void Empty() {
            _root = null;
        }

        public void Put(K key, V value) {
            _root = Put(_root, key, value);
        }

        private Node Put(Node x, K key, V value) {
            if (x == null) return new Node(key, value);
            if (key.CompareTo(x.Key) < 0) x.Left = Put(x.Left, key, value);
            else x.Right = Put(x.Right, key, value);
            return x;
        }

        /// <summary>
        /// The value stored under this very key object, else under the first key that compares
        /// equal to it; default(V) when there is none.
        /// </summary>
        public V Get(K key) {
            Node x = Find(key);
            return x == null ? default(V) : x.Value;
        }

        private Node Find(K key) {
            Node equal = null;
            for (Node x = _root; x != null; ) {
                int cmp = key.CompareTo(x.Key);
                if (cmp < 0) { x = x.Left; continue; }
                if (cmp == 0) {
                    if (Equals(x.Key, key)) return x;
                    if (equal == null) equal = x;
                }
                x = x.Right;
            }
            return equal;
        }

        /// <summary>
        /// Removes the entry of this very key object, else the first one whose key compares equal.
        /// </summary>
        public void Delete(K key) {
            Node target = Find(key);
            if (target == null) return;
            _root = Delete(_root, target);
        }

        private Node Delete(Node x, Node target) {
            if (x == target) {
                if (x.Left == null) return x.Right;
                if (x.Right == null) return x.Left;
                // The smallest node of the right subtree takes the deleted node's place.
                Node min = x.Right;
                while (min.Left != null) min = min.Left;
                min.Right = DeleteMin(x.Right);
                min.Left = x.Left;
                return min;
            }
            if (target.Key.CompareTo(x.Key) < 0) x.Left = Delete(x.Left, target);
            else x.Right = Delete(x.Right, target);
            return x;
        }

        private Node DeleteMin(Node x) {
            if (x.Left == null) return x.Right;
            x.Left = DeleteMin(x.Left);
            return x;
        }

        /// <summary>
        /// Keys from lo to hi, both inclusive, in order.
        /// </summary>
        public IEnumerable<K> Keys(K lo, K hi) {
            var queue = new Queue<K>();
            Keys(_root, queue, lo, hi);
            return queue;
        }

        protected virtual void Keys(Node x, Queue<K> queue, K lo, K hi) {
            if (x == null) return;
            int cmplo = lo.CompareTo(x.Key);
            int cmphi = hi.CompareTo(x.Key);
            if (cmplo < 0) Keys(x.Left, queue, lo, hi);
            if (cmplo <= 0 && cmphi >= 0) queue.Enqueue(x.Key);
            if (cmphi > 0) Keys(x.Right, queue, lo, hi);
        }
    }
}
