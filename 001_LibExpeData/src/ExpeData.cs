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
