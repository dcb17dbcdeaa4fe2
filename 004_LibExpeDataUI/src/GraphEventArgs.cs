using System;
using System.Collections.Generic;

namespace LibExpeDataUI
{
    /// <summary>
    /// Event args used in Graph events containing information about the currently visible graph state.
    /// </summary>
    public class GraphEventArgs : EventArgs
    {
        /// <summary>
        /// Channels currently displayed
        /// </summary>
        public IEnumerable<String> SelectedChannels;
        /// <summary>
        /// Indices of the selected channels, relative to the entire channel list
        /// </summary>
        public IEnumerable<Int32> SelectedChannelIndices;
        /// <summary>
        /// Sample index that the left-hand (time-wise) cursor lands on.
        /// </summary>
        public Int64 CursorStart;
        /// <summary>
        /// Sample index that the right-hand (time-wise) cursor lands on.
        /// </summary>
        public Int64 CursorEnd;
        /// <summary>
        /// Total number of samples displayed.
        /// </summary>
        public Int64 Samples;
    }
}
