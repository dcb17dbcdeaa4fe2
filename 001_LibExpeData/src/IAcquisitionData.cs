using System;
using System.Collections.Generic;
using System.Linq;

namespace LibExpeData
{
    /// <summary>
    /// Sample reader interface for aquisition data file.
    /// </summary>
    public interface IAcquisitionData:IDisposable
    {
        /// <summary>
        /// Returns index for the passed <see cref="Channel.Name"/>
        /// </summary>
        /// <param name="name"><see cref="Channel.Name"/> to search for</param>
        /// <returns></returns>
        int GetChannelByName(string name);
        /// <summary>
        /// Get <see cref="ExpeData.Channels"/> from file
        /// </summary>
        /// <returns></returns>
        List<Channel> GetChannels();
        /// <summary>
        /// Reads sample count from file.
        /// </summary>
        /// <returns></returns>
        uint ReadSampleCount();
        /// <summary>
        /// Attempts to read a sample for passed channel and sample.
        /// </summary>
        /// <param name="channel">Index of <see cref="Channel"/> to read</param>
        /// <param name="sample">sample index</param>
        /// <returns></returns>
        float ReadSample(int channel, long sample);
        /// <summary>
        /// Converts sample to DateTime
        /// </summary>
        /// <param name="sample">sample index to convert</param>
        /// <returns></returns>
        DateTime SampleToDateTime(long sample);
        /// <summary>
        /// Read marker list
        /// </summary>
        /// <returns></returns>
        List<Marker> ReadMarkers();
        /// <summary>
        /// Converts <see cref="DateTime"/> to sample.
        /// </summary>
        /// <param name="dateTime"><see cref="DateTime"/> to convert to sample</param>
        /// <param name="sampleCount">Total sample count for file</param>
        /// <returns></returns>
        long DateTimeToSample(DateTime dateTime, long sampleCount);

        /// <summary>
        /// Adds marker to file. Not implemented.
        /// </summary>
        /// <param name="sample">sample to write marker to.</param>
        /// <param name="key">Keystroke to represent event</param>
        void AddMarker(long sample, char key);

        /// <summary>
        /// Adds marker to file. Not implemented.
        /// </summary>
        /// <param name="sample">sample to write marker to.</param>
        /// <param name="key">Keystroke to represent event</param>
        /// <param name="note">Optional note to stow with marker.</param>
        void AddMarker(long sample, char key, string note);
    }
}
