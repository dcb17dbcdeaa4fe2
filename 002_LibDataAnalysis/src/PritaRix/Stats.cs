using System;
using System.Linq;

namespace LibDataAnalysis.PritaRix
{
    public static class Stats
    {
        public static float[] CalculateSlidingSD(float[] data, int sd_slide)
        {
            var return_data = new float[data.Length];
            // Only whole side points are used, so an even sd_slide of 10 gives a window of 11
            // samples, the same as 11.
            var side_points = sd_slide / 2;

            var epoch_data = new float[2 * side_points + 1];

            // Edges without a full window copy the first and last computed SD; data shorter than
            // the window leaves all zeros.
            for (var center = side_points; center < data.Length - side_points; center++)
            {
                epoch_data[0] = data[center];
                for (var i = 1; i <= side_points; i++)
                {
                    epoch_data[i] = data[center + i];
                    epoch_data[side_points * 2 + 1 - i] = data[center - i];
                }
                return_data[center] = CalculateSD(epoch_data);
                if (center == side_points)
                {
                    for (var i = 0; i < side_points; i++)
                    {
                        return_data[i] = return_data[center];
                    }
                }
            }
            for (var i = 1; i <= side_points; i++)
            {
                return_data[data.Length - i] = return_data[data.Length - side_points - 1];
            }
            return return_data;
        }

        /// <summary>
        /// Calculates the average of the data array
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public static float CalculateAverage(float[] data, int start_index = 0, int end_index = 0)
        {
            // end_index 0 means to the end of the array, so an empty range ending at 0 cannot be
            // asked for.
            if (end_index == 0)
                end_index = data.Length;

            var data_segment = new ArraySegment<float>(data, start_index, (end_index - start_index));
            return data_segment.Average();
        }

        /// <summary>
        /// Calculate the standard deviation of the array
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public static float CalculateSD(float[] data)
        {
            //Sum((value - avg)^2)
            var sum_of_squares = 0.0;

            //get the average
            var avg = CalculateAverage(data);

            foreach (var y in data)
            {
                //Sum((value - avg)^2)
                sum_of_squares += Math.Pow(y - avg, 2);
            }

            //calc the Standard Deviation (Sigma)
            return (float)Math.Pow(sum_of_squares / (data.Length - 1), 0.5);
        }

        /// <summary>
        /// Detects the sections with the lowest standard deviation based on a section length
        /// </summary>
        /// <param name="data"></param>
        /// <param name="section_length"></param>
        /// <returns></returns>
        public static int MostLevelIndex(float[] data, int section_length)
        {
            //define the min index value
            var min_sd_val = 100000000f;
            var min_sd_index = 0;

            // Alloc the local window data
            var local_data = new float[section_length];

            // Stop before we're going to gather indices beyond the end of the data
            for (var i = 0; i < data.Length - section_length; i++)
            {
                for (var j = 0; j < section_length; j++)
                {
                    local_data[j] = data[(i + j)];
                }
                var local_sd = CalculateSD(local_data);
                // Strict less-than keeps the earliest of equally level sections.
                if (local_sd < min_sd_val)
                {
                    min_sd_val = local_sd;
                    min_sd_index = i;
                }
            }
            return min_sd_index;
        }

        /// <summary>
        /// Calculates the SD of the entire "stable" window and returns that as well as the avg value
        /// </summary>
        /// <param name="data"></param>
        /// <param name="section_length"></param>
        /// <returns></returns>
        public static Tuple<int, float, float> MostLevelIndexMeanSD(float[] data, int section_length)
        {
            var min_index = MostLevelIndex(data, section_length);
            var window = new float[section_length];

            // The section is read from min_index onward, so data must hold at least section_length
            // samples.
            for (var i = min_index; i < min_index + section_length; i++)
            {
                //Don't reference outside window
                window[i - min_index] = data[i];
            }

            //Return the Index, avg value and sd
            return Tuple.Create(min_index, CalculateAverage(window), CalculateSD(window));
        }

    }
}
