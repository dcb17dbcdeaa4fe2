using System;
using LibDataAnalysis.PritaRix;

namespace LibDataAnalysis
{
    public static class IntakeAnalysis
    {
        /// <summary>
        /// This function runs down the data looking for a point at which the sd is &lt;= sd_trigger and remains so for at least average_window samples
        /// </summary>
        /// <param name="start_index"></param>
        /// <param name="intake_SDs"></param>
        /// <param name="sd_trigger"></param>
        /// <param name="average_window"></param>
        /// <returns></returns>
        public static int CheckForActiveEvent(int start_index, float[] intake_SDs, float sd_trigger, int average_window)
        {
            var outside_window_count = 0;

            for (var i = start_index; i < intake_SDs.Length; i++)
            {
                // Counts consecutive samples at or below sd_trigger; any sample above it restarts
                // the count.
                outside_window_count++;

                //Is this sample point above the sd_trigger?
                if (intake_SDs[i] > sd_trigger)
                {
                    outside_window_count = 0;
                }

                //After N samples within the sd_trigger we can assume we're done
                if (outside_window_count > average_window)
                {
                    // The returned index is the first sample of the quiet run: with average_window
                    // 5, the run is found at i and starts five samples back.
                    return (i - average_window);
                }
            }

            //If we reach the end of the data check, then we never entered a stable region
            return intake_SDs.Length;
        }

        /// <summary>
        /// Detects the start of an animal feeding event
        /// </summary>
        /// <param name="intake_SDs"></param>
        /// <param name="start_index"></param>
        /// <param name="sd_trigger"></param>
        /// <returns></returns>
        public static int DetectActiveEvent(float[] intake_SDs, int start_index, float sd_trigger)
        {
            //Locate the first point above the sd_trigger
            for (var i = start_index; i < intake_SDs.Length; i++)
            {
                //Did we reach a sample point above the sd_trigger?
                if (intake_SDs[i] > sd_trigger)
                {
                    //This is the start of the active event
                    return i;
                }
            }

            //If we reach the end of the data check, then we never left the stable region
            return intake_SDs.Length;
        }

        /// <summary>
        /// End of data is detected when the sd goes back in the window
        /// </summary>
        /// <param name="intake_SDs"></param>
        /// <param name="start_index"></param>
        /// <param name="sd_trigger"></param>
        /// <param name="window"></param>
        /// <returns></returns>
        public static int DetectEventEnd(float[] intake_SDs, int start_index, float sd_trigger, int window)
        {
            var outside_window_count = 0;

            for (var i = start_index; i < intake_SDs.Length; i++)
            {
                outside_window_count++;

                //Is this sample point above the sd_trigger?
                if (intake_SDs[i] > sd_trigger)
                {
                    outside_window_count = 0;
                }

                //After N samples within the sd_trigger we can assume we're done
                if (outside_window_count > window)
                {
                    // Points back to where the final stable run began, so the event ends at the
                    // first quiet sample rather than after the confirmation window.
                    return (i - window);
                }
            }

            //If we reach the end without having enough stability to "end" the data, then we will just have to go to the end of the file
            return intake_SDs.Length;
        }


        /// <summary>
        /// Detects the boundaries of a screw jam or screw movement
        /// </summary>
        /// <param name="intake_data">The raw intake data</param>
        /// <param name="start_index">The start of the actual intake SD crossing</param>
        /// <param name="end_index">The end of the actual intake SD crossing</param>
        /// <param name="window"></param>
        /// <param name="average_window"></param>
        /// <returns></returns>
        public static IntakeEventData CalculatePreAndPostEventData(float[] intake_data, int start_index, int end_index, int window, int average_window)
        {
            var returnObject = new IntakeEventData();
            // A start_index of -1 marks an event with too little data on either side to measure
            // pre and post mass.
            returnObject.start_index = -1;

            // Near the start of the data the pre-event window is shrunk to what is available, but
            // it must still hold at least average_window samples.
            if (start_index - window < 0)
            {
                if (start_index - average_window < 0)
                    return returnObject;

                window = start_index;
            }
            // The post window shares the same window variable, so a shortened pre window also
            // shortens the post window.
            if (end_index + window > intake_data.Length)
            {
                if (end_index + average_window > intake_data.Length)
                    return returnObject;

                window = intake_data.Length - end_index;
            }

            returnObject.start_index = start_index;
            returnObject.end_index = end_index;

            // we need a small windows to check the pre-sd (calc SD windows)
            {
                var working_data = new float[window];
                for (var i = 0; i < window; i++) working_data[i] = intake_data[start_index - window + i];

                var mean_data = Stats.MostLevelIndexMeanSD(working_data, average_window);

                // The level-section offset is relative to the copied slice, so it is shifted back
                // into intake_data coordinates.
                returnObject.pre_index = start_index - window + mean_data.Item1;
                returnObject.pre_mass = mean_data.Item2;
                returnObject.pre_sd = mean_data.Item3;
            }

            {
                var working_data = new float[window];
                for (var i = 0; i < window; i++) working_data[i] = intake_data[(end_index + i)];

                var mean_data = Stats.MostLevelIndexMeanSD(working_data, average_window);

                returnObject.post_index = end_index + mean_data.Item1;
                returnObject.post_mass = mean_data.Item2;
                returnObject.post_sd = mean_data.Item3;
            }

            returnObject.length = returnObject.end_index - returnObject.start_index;
            // Intake is the mass drop across the event: pre 12.0 and post 9.5 give 2.5, and a gain
            // comes out negative.
            returnObject.total_intake = returnObject.pre_mass - returnObject.post_mass;

            return returnObject;
        }

        public static IntakeEventData CombineIntakeEvents(IntakeEventData intakeEventData)
        {
            if (intakeEventData.sub_events.Count < 1)
                return intakeEventData;

            // Spans from the first to the last sub-event, so sub_events must be in time order;
            // empty lists leave the event unchanged.
            intakeEventData.start_index = intakeEventData.sub_events[0].start_index;
            intakeEventData.end_index = intakeEventData.sub_events[intakeEventData.sub_events.Count - 1].end_index;
            intakeEventData.length = intakeEventData.end_index - intakeEventData.start_index;

            intakeEventData.pre_mass = intakeEventData.sub_events[0].pre_mass;
            intakeEventData.post_mass = intakeEventData.sub_events[intakeEventData.sub_events.Count - 1].post_mass;

            intakeEventData.pre_index = intakeEventData.sub_events[0].pre_index;
            // post_index is taken from the last sub-event's end_index, not its post_index.
            intakeEventData.post_index = intakeEventData.sub_events[intakeEventData.sub_events.Count - 1].end_index;

            intakeEventData.pre_sd = intakeEventData.sub_events[0].pre_sd;
            intakeEventData.post_sd = intakeEventData.sub_events[intakeEventData.sub_events.Count - 1].post_sd;

            return intakeEventData;
        }
    }
}
