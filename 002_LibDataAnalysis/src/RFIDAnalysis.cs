using System;
using System.Collections.Generic;

namespace LibDataAnalysis
{
    public static class RFIDAnalysis
    {
        /// <summary>
        /// Return a hash with the probability of being the animals in the entire
        /// RFID channel between start_sample and end_sample.
        /// </summary>
        /// <param name="rfid_data">The RFID data to analyze</param>
        /// <param name="start_sample">The sample corresponding to the start of the event</param>
        /// <param name="end_sample">The sample corresponding to the end of the event</param>
        /// <returns></returns>
        public static Dictionary<int, double> Detected_RFID(List<float> rfid_data, int start_sample, int end_sample)
        {
            // makes the return dictionary
            var dict = new Dictionary<int, double>();

            // creates a list with the RFID in the event
            var event_data = rfid_data.GetRange(start_sample - 1, (end_sample - start_sample));

            // sets the incrementals
            var incremental = 0.5 / (end_sample - start_sample);

            // iterates on the sequence within start_sample and end_sample
            foreach (var _id in event_data)
            {
                // Float channel values are truncated to integer IDs; 0 means no tag was read.
                var _int_id = (int)_id;

                // if ID == 0, ignores the ID
                if (_int_id == 0)
                    continue;

                // a new ID starts at 0.5, each sample adds more probability (0.5 / samples)
                if (!dict.ContainsKey(_int_id))
                    dict.Add(_int_id, 0.5);

                // Each hit adds 0.5 / span, so an ID present for every sample of a 10-sample event
                // scores 0.5 + 10 × 0.05 = 1.0.
                dict[_int_id] += incremental;
            }

            return dict;
        }

        public static Dictionary<int, double> Undetected_RFID(List<float> rfid_data, int start_sample, int end_sample, int tolerance)
        {
            // makes the return dictionary
            var dict = new Dictionary<int, double>();

            // ignores if arguments are messed up
            if (tolerance == 0)
                return dict;

            // start the variables for go/no-go events
            bool left_done = false;
            bool right_done = false;
            var rfid_length = rfid_data.Count;

            var i = 0;
            // Searches outward from both event edges at the same time, one step per side per pass,
            // until each side finds a nonzero ID.
            while (i <= Math.Max(start_sample - 1, rfid_length - end_sample))
            {
                if (start_sample - i >= 0 && !left_done)
                {
                    var left_id = (int)rfid_data[start_sample - i];
                    if (left_id != 0)
                    {
                        left_done = true;
                        // An ID already seen on the other side stops the search without
                        // overwriting its closer score.
                        if (dict.ContainsKey(left_id))
                            break;
                        // Score falls with distance: 0.5 at the edge, 0.25 when i equals
                        // tolerance, tending to 0 far away.
                        dict[left_id] = Math.Atan(-1.0 * i / tolerance) / (Math.PI) + 0.5;
                    }
                }
                if (end_sample + i < rfid_length && !right_done)
                {
                    var right_id = (int)rfid_data[end_sample + i];
                    if (right_id != 0)
                    {
                        right_done = true;
                        if (dict.ContainsKey(right_id))
                            break;
                        dict[right_id] = Math.Atan(-1.0 * i / tolerance) / (Math.PI) + 0.5;
                    }
                }
                if (left_done & right_done)
                    break;

                // increment i
                i++;
            }
            return dict;
        }

        public static List<int> Extract_IDs_From_Channel(List<float> rfid_data)
        {
            // start a return variable
            var _idList = new List<int>();

            // load the full data for RFID
            foreach (var _id in rfid_data)
            {
                var id = (int)_id;
                if (id == 0)
                    continue;

                if (!_idList.Contains(id))
                    _idList.Add(id);
            }

            // The result holds each nonzero ID once, in ascending order.
            _idList.Sort();

            return _idList;
        }
    }
}
