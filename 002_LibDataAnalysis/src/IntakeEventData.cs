/*
 * Holds one intake event's index bounds, pre/post mass, index and SD values, and a sub_events list
 * that CombineIntakeEvents merges into the outer record.
 */
using System.Collections.Generic;

namespace LibDataAnalysis
{
    public struct IntakeEventData
    {
        public int start_index;
        public int end_index;
        public int length;
        public float pre_mass;
        public float post_mass;
        public float pre_index;
        public float post_index;
        public float pre_sd;
        public float post_sd;
        public float total_intake;
        public float mean_sd;

        public List<IntakeEventData> sub_events;
    }
}
