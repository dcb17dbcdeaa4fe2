/*
 * Computes summary statistics of a float array on a background thread. One pass over the input
 * finds the minimum and maximum with their indices, the sum and a count per distinct value. Mode,
 * median (from a sorted copy), mean and population standard deviation are then derived from those
 * results. Callers start the work with Begin and read the public fields once Ready turns true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace LibExpeDataUI
{
    internal class DataAnalyzer
    {
        private readonly float[] _input;
        /// <summary>
        /// Set only as the last step of Analyze, after every statistic field has been written.
        /// </summary>
        public bool Ready = false;

        /// <summary>
        /// The infinite starting values make the first element replace both Min and Max.
        /// </summary>
        public float Min = float.PositiveInfinity;
        public float Max = float.NegativeInfinity;
        public float Mean;
        public float Median;
        public float Mode;
        public float StdDev;

        public long MinSample;
        public long MaxSample;

        public DataAnalyzer(float[] input)
        {
            _input = input;
        }

        public void Begin()
        {
            // Analyze runs on a new thread, so Begin returns at once and the fields fill in later.
            var t = new Thread(Analyze);
            t.Start();
        }

        private void Analyze()
        {
            double sum = 0.0;
            var counter = new Dictionary<float, int>();

            for (int i = 0; i < _input.Length; i++)
            {
                // Strict comparisons keep the first index of a repeated extreme in MinSample and
                // MaxSample.
                if (_input[i] < Min)
                {
                    Min = _input[i];
                    MinSample = i;
                }
                if (_input[i] > Max)
                {
                    Max = _input[i];
                    MaxSample = i;
                }
                sum += _input[i];

                // A value's first sighting stores 0, so each count is its occurrences minus one;
                // the mode search only compares counts, so their ranking is unchanged.
                if (counter.ContainsKey(_input[i]))
                    counter[_input[i]]++;
                else
                    counter.Add(_input[i], 0);
            }

            //Mode
            var mode = new KeyValuePair<float, int>(0, 0);
            foreach (var kvp in counter)
            {
                // Strict greater-than keeps the earlier enumerated key when two values tie.
                if (kvp.Value > mode.Value)
                    mode = kvp;
            }
            Mode = mode.Key;

            //Median
            var list = _input.ToList();
            list.Sort();

            // Odd length 5 takes sorted index 2; even length 4 averages sorted indices 2 and 1.
            if (_input.Length % 2 == 1)
                Median = list[_input.Length / 2];
            else
                Median = (list[(_input.Length / 2)] + list[(_input.Length / 2) - 1]) / 2f;

            //Average
            Mean = (float)(sum / _input.Length);

            //Std. Dev.
            sum = _input.Sum(t => Math.Pow(t - Mean, 2));
            // Dividing by the element count gives the population deviation, e.g. {1, 3}: mean 2,
            // squared deviations 1 + 1 = 2, divided by 2 gives 1, so StdDev is 1.
            sum /= _input.Length;
            StdDev = (float)Math.Sqrt(sum);

            Ready = true;
        }
    }
}
