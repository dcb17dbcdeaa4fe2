using System;
using System.Collections.Generic;
using System.Text;

namespace LibExpeData
{
    /// <summary>
    /// Describes a channel of recorded data
    /// </summary>
    public partial class Channel
    {
        /// <summary>
        /// Channel name
        /// </summary>
        public string Name = "";
        /// <summary>
        /// Channel units
        /// </summary>
        public string Units = "";
        /// <summary>
        /// Instrument which generates the channel's data
        /// </summary>
        public string Instrument = "";
        /// <summary>
        /// Additional unused channel information
        /// </summary>
        public byte[] Extra = new byte[196];

        /// <summary>
        /// Provides string representation of the Channel's name.
        /// </summary>
        /// <returns>
        /// The channel name as a string.
        /// </returns>
        public string ToString()
        {
            return Name;
        }
    }

    /// <summary>
    /// Represents basic information for an individual ExpeData file.
    /// </summary>
    public abstract partial class ExpeData : IDisposable
    {
        /// <summary>
        /// Magic number determining file type.  Always 1003.
        /// </summary>
        public float ID;
        /// <summary>
        /// File format version number.
        /// </summary>
        public float Version = 1.04f;
        /// <summary>
        /// Indicates if this file was truncated due to an incomplete download, interrupted write, etc.
        /// </summary>
        /// <remarks>
        /// A truncated file has a negative sample count in its header.
        /// </remarks>
        public bool IsTruncated { get; protected set; }
        /// <summary>
        /// Time of start of data, see <see cref="SampleToDateTime"/> and <see cref="DateTimeToSample(System.DateTime)"/>.
        /// </summary>
        public System.DateTime Date;
        /// <summary>
        /// Time interval between consecutive samples in seconds.
        /// </summary>
        public float SampleInterval = 1f;
        /// <summary>
        /// Free-text remark or note attached to the file.
        /// </summary>
        public string Remarks = string.Empty;
        /// <summary>
        /// 50 numeric user-defined variables.
        /// </summary>
        public float[] UserVars;
        /// <summary>
        /// Length of free-text variable VariableList.
        /// </summary>
        public int VariableLength;
        /// <summary>
        /// Free-text variable list stored in the footer, often empty.
        /// </summary>
        public string VariableList;

        /// <summary>
        /// List of markers.
        /// </summary>
        public System.Collections.Generic.List<Marker> Markers = new System.Collections.Generic.List<Marker>();
        /// <summary>
        /// Number of samples per channel in this file.
        /// </summary>
        protected uint _sampleCount;
        /// <summary>
        /// Number of markers read from the footer.
        /// </summary>
        protected int _markerCount;
        /// <summary>
        /// Number of notes associated with markers.
        /// </summary>
        protected int _noteCount;
        /// <summary>
        /// List of channels present in this file.
        /// </summary>
        public System.Collections.Generic.List<Channel> Channels = new System.Collections.Generic.List<Channel>();
        /// <summary>
        /// Name of this file.
        /// </summary>
        public string FileName = string.Empty;
        /// <summary>
        /// Path to this file.
        /// </summary>
        public string FilePath = string.Empty;
        /// <summary>
        /// Original name of the file, stored at the end of the footer if present
        /// </summary>
        public string OriginalFileName;

        /// <summary>
        /// Number of samples per channel in this file.
        /// </summary>
        public uint SampleCount
        {
            get
            {
                return _sampleCount;
            }
        }

        /// <summary>
        /// Number of markers in this file; the size of the Markers list.
        /// </summary>
        public int MarkerCount
        {
            get
            {
                return Markers.Count;
            }
        }

        /// <summary>
        /// Gets the number of notes associated with markers in the file
        /// </summary>
        public int NoteCount
        {
            get
            {
                return _noteCount;
            }
        }

        /// <summary>
        /// Number of channels in this file; the size of the Channels list.
        /// </summary>
        public int ChannelCount
        {
            get
            {
                return Channels.Count;
            }
        }

        /// <summary>
        /// Returns the file start offset of a given sample.
        /// </summary>
        /// <param name="channel">Identifier for the channel.</param>
        /// <param name="sample">Identifier for the sample.</param>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfSample(int channel, long sample)
        {
            // Samples follow the 20-byte header as interleaved 4-byte floats, one per channel per
            // sample. With 3 channels, sample 2 of channel 1 starts at 20 + 2*3*4 + 1*4 = 48.
            return 20L + sample * ChannelCount * 4L + channel * 4;
        }

        /// <summary>
        /// Returns the file start offset of the ancillary data.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfAncillary()
        {
            // A truncated file's footer is read from the sidecar, which holds only the ancillary
            // block and footer, so offsets there count from 0 rather than from the end of the
            // samples.
            if (IsTruncated)
                return 0;
            else
                return 20 + ChannelCount * SampleCount * 4;
        }

        /// <summary>
        /// Returns the file start offset of the date information.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfDate()
        {
            // Each channel has 40 bytes of ancillary data ahead of the date. The date block is six
            // 4-byte floats, which is why the remarks start 24 bytes later.
            return StartOfAncillary() + ChannelCount * 40;
        }

        /// <summary>
        /// Returns the file start offset of the remarks.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfRemarks()
        {
            return StartOfDate() + 24;
        }

        /// <summary>
        /// Returns the file start offset of the markers.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfMarker(int i)
        {
            // This skips 240 bytes of remarks and the 4-byte marker count; then each marker takes
            // one 4-byte slot.
            return StartOfRemarks() + 240 + 4 + i * 4;
        }

        /// <summary>
        /// Returns the file start offset of the note count.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfNoteCount()
        {
            // The note count comes straight after the last marker slot, so MarkerCount must
            // already be final when this is called.
            return StartOfMarker(MarkerCount);
        }

        /// <summary>
        /// Returns the file start offset of the marker notes.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfMarkerNote(int i)
        {
            // Notes are fixed 256-byte blocks that follow the 4-byte note count.
            return StartOfNoteCount() + 4 + i * 256;
        }

        /// <summary>
        /// Returns the file start offset of channel details.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfChannelDetails(int i)
        {
            // The 4 bytes skip the channel-count field that comes before the 268-byte channel
            // descriptors.
            return StartOfMarkerNote(NoteCount) + 4 + i * 268;
        }

        /// <summary>
        /// Returns the file start offset of the variable list length.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfVariableLength()
        {
            // This skips the 50 four-byte user variables, 200 bytes in all, that follow the
            // channel descriptors.
            return StartOfChannelDetails(ChannelCount) + 200;
        }

        /// <summary>
        /// Returns the file start offset of the filename.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfFileName()
        {
            // This skips the variable list text plus 8 bytes: the 4-byte length at the start of
            // the region and a further 4-byte field that comes before the file name.
            return StartOfVariableLength() + VariableLength + 8;
        }

        /// <summary>
        /// Returns the file start offset of the pathname.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfFilePath()
        {
            // The file name field is a fixed 64 bytes.
            return StartOfFileName() + 64;
        }

        /// <summary>
        /// Returns the file start offset of the extended remarks.
        /// </summary>
        /// <returns>The start offset as a long.</returns>
        protected long StartOfExtendedRemarks()
        {
            // The path field is a fixed 128 bytes. The 4-byte extended remark length sits at this
            // offset, and the text follows it.
            return StartOfFilePath() + 128;
        }

        /// <summary>
        /// Finds the channel number matching provided string.
        /// </summary>
        /// <param name="name">The channel name to search for.  Case insensitive.</param>
        /// <returns>The channel index matching the provided name, or -1 if the channel is not present in the file.</returns>
        public int GetChannelByName(string name)
        {
            for (int i = 0; i < ChannelCount; i++)
            {
                // Names are compared with ToLower on both sides. A null name throws, and when
                // names repeat the first match wins.
                if (Channels[i].Name.ToLower() == name.ToLower())
                    return i;
            }

            return -1;
        }

        /// <summary>
        /// Returns the list of available channels.
        /// </summary>
        /// <returns>The channel list.</returns>
        public List<Channel> GetChannels()
        {
            return Channels;
        }

        /// <summary>
        /// Converts a sample number into a DateTime object based on the Date and SampleInterval members.
        /// </summary>
        /// <param name="sample">The number of the sample you wish to find the Date for.</param>
        /// <returns>A <see cref="DateTime"/> representation of the date for the provided sample.</returns>
        public System.DateTime SampleToDateTime(long sample)
        {
            return Date.AddSeconds(sample * SampleInterval);
        }

        /// <summary>
        /// Converts a DateTime object into a sample number based on the Date and SampleInterval members.
        /// </summary>
        /// <param name="dateTime"> The date you wish to find the sample for.</param>
        /// <returns>A sample number representation relative to the ExpeData members.</returns>
        public long DateTimeToSample(System.DateTime dateTime)
        {
            // The upper bound is inclusive, so the instant one interval past the last sample is
            // still accepted.
            if (dateTime < Date || dateTime > Date.AddSeconds(SampleCount * SampleInterval))
            {
                throw new ExpeDataException("date out of range");
            }

            // The result is truncated toward zero, so times between samples map to the earlier
            // sample.
            return (long)(dateTime.Subtract(Date).TotalSeconds / SampleInterval);
        }


        /// <summary>
        /// Converts a DateTime object into a sample number based on the Date and SampleInterval members, without checking the file's range.
        /// </summary>
        /// <param name="dateTime"> The date you wish to find the sample for.</param>
        /// <param name="sampleCount">Sample count to validate against; must not be zero.</param>
        /// <returns>A sample number representation relative to the ExpeData members.</returns>
        public long DateTimeToSample(System.DateTime dateTime, long sampleCount)
        {
            if (dateTime == System.DateTime.MinValue)
            {
                throw new ExpeDataException("date out of range");
            }
            if (sampleCount == 0)
            {
                throw new ExpeDataException("sampleCount not valid");
            }

            // No range check is made against the file, so times before Date give negative sample
            // numbers.
            return (long)(dateTime.Subtract(Date).TotalSeconds / SampleInterval);
        }

        protected ExpeData() { }
    }
}
