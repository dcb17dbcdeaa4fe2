using System;

namespace LibExpeData
{
    /// <summary>
    /// Struct to add to header and footer for  .exp file.
    /// </summary>
    public struct ExpeMetaData
    {
        #region Header
        /// <summary>
        /// ID for .exp file
        /// </summary>
        public float? ID;
        /// <summary>
        /// formatting version of .exp file.
        /// </summary>
        public float? Version;
        /// <summary>
        /// Count of channels for header
        /// </summary>
        public float? HeaderChannelCount;
        /// <summary>
        /// Used for .exp file - -1 for writing, accurately reported for reading
        /// </summary>
        public float? SampleCount;
        /// <summary>
        /// Seconds per sample
        /// </summary>
        public float? SampleInterval;

        #endregion

        #region Footer
        /// <summary>
        /// Day recorded
        /// </summary>
        public float? Day;
        /// <summary>
        /// Month recorded
        /// </summary>
        public float? Month;
        /// <summary>
        /// Year of recording
        /// </summary>
        public float? Year;
        /// <summary>
        /// Hour of recording
        /// </summary>
        public float? Hour;
        /// <summary>
        /// Minute of recording
        /// </summary>
        public float? Minute;
        /// <summary>
        /// Second of recording
        /// </summary>
        public float? Second;
        /// <summary>
        /// User defined remarks. Truncated to 240 bytes, remaining bytes written to <see cref="ExtendedRemarks"/>.
        /// </summary>
        public string Remarks;
        /// <summary>
        /// count of channels for footer formatted file
        /// </summary>
        public uint? FooterChannelCount;
        /// <summary>
        /// Count of markers in file
        /// </summary>
        public uint? MarkerCount;
        /// <summary>
        /// Sample locations for markers
        /// </summary>
        public uint?[] MarkerArray;
        /// <summary>
        /// Count if notes in markers.
        /// </summary>
        public uint? NoteCount;
        /// <summary>
        /// Keys in markers
        /// </summary>
        public uint?[] NoteArray;
        /// <summary>
        /// Full details for channels
        /// </summary>
        public string ChannelDetails;
        
        /// <summary>
        /// Optional user defined floats.
        /// </summary>
        public float?[] UserVariables;
        /// <summary>
        /// Length of <see cref="VariableAlias"/> in bytes
        /// </summary>
        public uint? VariableAliasLength;
        /// <summary>
        /// String identifieres for user defined floats.
        /// </summary>
        public string VariableAlias;
        /// <summary>
        /// Legacy member for h.ini save path.
        /// </summary>
        public float? StringLength;
        /// <summary>
        /// Legacy member for h.ini save file name.
        /// </summary>
        public string SetupFileName;
        /// <summary>
        /// Legacy member for h.ini save path.
        /// </summary>
        public string SetupFilePath;
        /// <summary>
        /// Length of <see cref="ExtendedRemarks"/> in bytes
        /// </summary>
        public uint? ExtendedRemarksLength;
        /// <summary>
        /// Only populated if <see cref="Remarks"/> is longer than 240 bytes.
        /// </summary>
        public string ExtendedRemarks;
        /// <summary>
        /// Length of <see cref="OriginalFileName"/> in bytes
        /// </summary>
        public uint? FileNameLength;
        /// <summary>
        /// Always retains the file name of the origial file, in case of rename of file.
        /// </summary>
        public string OriginalFileName;
        #endregion
    }
}
