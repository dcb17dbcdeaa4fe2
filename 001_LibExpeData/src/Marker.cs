namespace LibExpeData
{
    /// <summary>
    /// Marker for a .exp file
    /// </summary>
    public class Marker
    {
        /// <summary>
        /// Set to sample where event happened.
        /// </summary>
        public uint Sample { get; set; }
        /// <summary>
        /// Second character in Uint32, represents keystoke responsible for event.
        /// </summary>
        public int Key { get; set; }
        /// <summary>
        /// Optional string that will be written to .exd file.
        /// </summary>
        public string Note { get; set; }
        /// <summary>
        /// New instance of empty <see cref="Marker"/>.
        /// </summary>
        public Marker()
        {

        }
    }
}
