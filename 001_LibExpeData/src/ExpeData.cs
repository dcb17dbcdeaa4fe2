using System;
using System.Collections.Generic;

namespace LibExpeData
{
    /// <summary>
    /// Provides access to the member variables for <see cref="ExpeDataReader"/>, <see cref="IncompleteExpeDataReader"/>, and <see cref="ExpeDataWriter"/>.
    /// </summary>
    public abstract partial class ExpeData:IDisposable
    {
        /// <summary>
        /// Converts sample index to <see cref="DateTime"/> using <see cref="Date"/> as the start time.
        /// </summary>
        /// <param name="sample">Sample index to convert</param>
        /// <returns>Sample converted</returns>
        public DateTime SampleToDateTime(long sample) => Date.AddSeconds(sample * SampleInterval);

        /// <summary>
        /// Adds durection to <see cref="Date"/> for passed sample index to return sample.
        /// </summary>
        /// <param name="dateTime"><see cref="DateTime"/> to convert to sample index</param>
        /// <param name="sampleCount">total samples in file</param>
        /// <returns></returns>
        public long DateTimeToSample(DateTime dateTime, long sampleCount)
        {
            // Times before the start date are rejected rather than mapped to a negative index. The
            // sampleCount argument is not used here, so a time past the end still yields an index
            // beyond the recording.
            if (dateTime < Date) throw new ExpeDataException("Cannot find sample for date before it was recorded.");
            var duration = dateTime - Date;

            // The index is truncated toward zero, so a time between two samples maps to the
            // earlier one. For example, 2.5 s after Date with a 1 s interval gives index 2.
            return (long)(duration.TotalSeconds / SampleInterval);

        }
        /// <summary>
        /// Adds durection to <see cref="Date"/> for passed sample index to return sample.
        /// </summary>
        /// <param name="dateTime"><see cref="DateTime"/> to convert to sample index</param>
        /// <returns></returns>
        public long DateTimeToSample(DateTime dateTime)
        {
            // Same conversion as the overload above, kept for callers that have no sample count.
            if (dateTime < Date) throw new ExpeDataException("Cannot find sample for date before it was recorded.");
            var duration = dateTime - Date;

            return (long)(duration.TotalSeconds / SampleInterval);

        }
        /// <summary>
        /// Search for channel by name, returns index.
        /// </summary>
        /// <param name="name"><see cref="Channel.Name"/> to search for</param>
        /// <returns><see cref="List{T}"/> index value</returns>
        public int GetChannelByName(string name)
        {
            // Returns -1 for a null channel list or an empty name, so callers can test for -1
            // alone and never get an exception.
            if (Channels == null || string.IsNullOrEmpty(name)) return -1;

            for (int i = 0; i < Channels.Count; i++)
            {
                // The match is exact and case-sensitive, and the first matching channel wins when
                // names repeat.
                if (Channels[i].Name == name) return i;
            }

            return -1;
        }
        /// <summary>
        /// Returns all channels in file
        /// </summary>
        /// <returns></returns>
        public List<Channel> GetChannels() => Channels;

        /// <summary>
        /// Clears <see cref="Channels"/>, <see cref="Markers"/> and <see cref="Remarks"/>.
        /// </summary>
        public virtual void Dispose()
        {
            // Throws if Channels or Markers is null, so derived types must create both lists
            // before Dispose can run.
            Channels.Clear();
            Markers.Clear();
            Remarks = string.Empty;
        }
    }
}
