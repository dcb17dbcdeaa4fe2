using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.IO.MemoryMappedFiles;

namespace LibExpeData
{
    /// <summary>
    /// Object to read ".exp" files. Implementes <see cref="IAcquisitionData"/>.
    /// </summary>
    public class ExpeDataReader : ExpeData, IAcquisitionData
    {
        ///<summary>
        /// The <see cref="BinaryReader"/> used to read the .exp file.
        ///</summary>
        protected BinaryReader _stream;
        /// <summary>
        /// The <see cref="MemoryMappedFile"/> used to allow reading file being written to. 
        /// </summary>
        protected MemoryMappedFile _mem;
        /// <summary>
        /// The <see cref="FileStream"/> to be mapped or held by <see cref="_mem"/>.
        /// </summary>
        protected FileStream _fileStream;
        #region Constructor

        /// <summary>
        /// Creaes new <see cref="ExpeDataReader"/>
        /// </summary>
        public ExpeDataReader()
        {
            Markers = new List<Marker>();
            Channels = new List<Channel>();
            Date = default(DateTime);
        }

        #endregion

        /// <summary>
        /// first major method to read expe file. inintializes <see cref="_stream"/>, <see cref="_mem"/> and <see cref="_fileStream"/> private members.
        /// </summary>
        /// <param name="filename"></param>
        protected virtual void ReadHeader(string filename)
        {
            _stream?.Dispose();
            _mem?.Dispose();
            _fileStream?.Dispose();
            Channels.Clear();
            Markers.Clear();
            Date = default(DateTime);
            // FileShare.ReadWrite lets the file be opened while a writer still holds it for
            // writing.
            _fileStream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

            // A new GUID makes the map name unique, so two readers of the same file do not collide
            // on one named map.
            _mem = MemoryMappedFile.CreateFromFile(_fileStream, "expeMap" + Guid.NewGuid().ToString(), 0, MemoryMappedFileAccess.Read, HandleInheritability.Inheritable, false);

            // The view covers the length as it was at open time, so samples appended later cannot
            // be reached through this reader.
            _stream = new BinaryReader(_mem.CreateViewStream(0, _fileStream.Length, MemoryMappedFileAccess.Read));


            ID = _stream.ReadSingle();
            Version = _stream.ReadSingle();
            // Header fields are stored as floats, including counts, so they are read as singles
            // and then cast.
            int channels = (int)_stream.ReadSingle();
            // Each channel needs at least 308 bytes in the file, which is 40 + 268 per channel in
            // the footer. A corrupt count is rejected here before thousands of list entries are
            // allocated.
            if ((long)channels * 308 > _stream.BaseStream.Length) throw new ExpeDataException("Channel count exceeds the size of the file.");
            for (int i = 0; i < channels; i++)
            {
                Channels.Add(new Channel());
            }
            // A header holding -1 casts to a huge unsigned value, and IncompleteExpeDataReader
            // checks for that to detect an unfinished recording.
            _sampleCount = unchecked((uint)(long)_stream.ReadSingle());
            SampleInterval = _stream.ReadSingle();
        }
        /// <summary>
        /// Reads footer for <see cref="ExpeDataReader"/>.
        /// </summary>
        protected void ReadFooter()
        {

            _stream.BaseStream.Seek(StartOfDate(), SeekOrigin.Begin);
            // Date begins at DateTime.MinValue, which is 1/1/0001. Adding (stored value - 1) to
            // each field turns it into the recorded day, month and year; for example, a year field
            // of 2020 gives year 1 + 2019.
            Date = Date.AddDays((int)_stream.ReadSingle() - 1);
            Date = Date.AddMonths((int)_stream.ReadSingle() - 1);
            Date = Date.AddYears((int)_stream.ReadSingle() - 1);
            Date = Date.AddHours((int)_stream.ReadSingle());
            Date = Date.AddMinutes((int)_stream.ReadSingle());
            Date = Date.AddSeconds((int)_stream.ReadSingle());
            // The first 240 characters of remarks; any extended remarks are appended at the end of
            // the footer.
            Remarks = new string(_stream.ReadChars(240));

            _markerCount = (int)_stream.ReadUInt32();
            // Rejects marker counts that could not fit at 4 bytes each, so a corrupt count cannot
            // cause a huge allocation.
            if ((long)_markerCount * 4 > _stream.BaseStream.Length) throw new ExpeDataException("Marker count exceeds the size of the file.");

            for (int i = 0; i < _markerCount; i++) Markers.Add(new Marker());


            // The note count is located through StartOfNoteCount, which depends on the marker
            // count just read. That is why the marker list has to be sized first.
            _stream.BaseStream.Seek(StartOfNoteCount(), SeekOrigin.Begin);

            _noteCount = (int)_stream.ReadUInt32();

            for (int i = 0; i < MarkerCount; i++)
            {
                var marker = Markers[i];
                _stream.BaseStream.Seek(StartOfMarker(i), SeekOrigin.Begin);
                uint mark = _stream.ReadUInt32();
                // Each marker packs key * 1,000,000 + sample. For example, 65,001,234 decodes to
                // key 65 and sample 1,234, so samples at or above 1,000,000 cannot be represented.
                marker.Sample = (uint)(mark % 1000000);
                int key = (int)(mark / 1000000);
                // A key of 128 or more flags a marker that has a note; the real key is the value
                // minus 128.
                if (key < 128)
                {
                    marker.Key = key;
                    continue;
                }
                marker.Key = key - 128;
                // The note slot is chosen by key - 1, not by marker position, so two noted markers
                // with the same key share one slot.
                long notePos = StartOfMarkerNote(marker.Key - 1);
                _stream.BaseStream.Seek(notePos, SeekOrigin.Begin);
                char[] chars = _stream.ReadChars(256);
                marker.Note = new string(chars);
            }

            for (int i = 0; i < Channels.Count; i++)
            {
                _stream.BaseStream.Seek(StartOfChannelDetails(i), SeekOrigin.Begin);
                // Fixed ASCII fields of 24, 16 and 32 bytes plus a 196-byte block, 268 bytes per
                // channel, which matches Channel.ToByteArray.
                Channels[i].Name = Encoding.ASCII.GetString(_stream.ReadBytes(24)).Trim();
                Channels[i].Units = Encoding.ASCII.GetString(_stream.ReadBytes(16)).Trim();
                Channels[i].Instrument = Encoding.ASCII.GetString(_stream.ReadBytes(32)).Trim();
                Channels[i].Extra = _stream.ReadBytes(196);
            }

            _stream.BaseStream.Seek(StartOfVariableLength(), SeekOrigin.Begin);
            VariableLength = _stream.ReadInt32();
            _stream.BaseStream.Seek(StartOfFileName(), SeekOrigin.Begin);
            FileName = new string(_stream.ReadChars(64));
            _stream.BaseStream.Seek(StartOfFilePath(), SeekOrigin.Begin);
            FilePath = new string(_stream.ReadChars(128));
            int extraSize = _stream.ReadInt32();

            // The stored length is capped at the bytes that remain, so a bad length cannot read
            // past the end of the mapped view.
            Remarks += new string(_stream.ReadChars((int)Math.Min(extraSize, _stream.BaseStream.Length - _stream.BaseStream.Position)));
        }

        /// <summary>
        /// Calls <see cref="ReadHeader(string)"/> and <see cref="ReadFooter"/>.  Is the final call for most file loading operations.
        /// </summary>
        /// <remarks>
        /// each call reinitializes entire reader, so care should be taken that memory leaks do not occur.
        /// </remarks>
        /// <param name="filename">name of file to open.</param>
        public virtual void LoadFromFile(string filename)
        {
            // ReadFooter relies on the channel count and the open streams that ReadHeader sets up,
            // so the two must run in this order.
            ReadHeader(filename);

            ReadFooter();
        }


        /// <summary>
        /// Reads total sample size of file. <see cref="SampleCount"/> will be -1 for <see cref="IncompleteExpeDataReader"/>.
        /// </summary>
        /// <returns></returns>
        public virtual uint ReadSampleCount() => SampleCount;

        /// <summary>
        /// attempts to read a sample for passed channel and sample.
        /// </summary>
        /// <param name="channel"><see cref="Channel"/> to read.</param>
        /// <param name="sample">sample index to read.</param>
        /// <returns></returns>
        public float ReadSample(int channel, long sample)
        {
            // Throws if no file has been loaded, because _stream is null until ReadHeader runs.
            _stream.BaseStream.Seek(StartOfSample(channel, sample), SeekOrigin.Begin);

            float result = _stream.ReadSingle();
            // Rewinds to the start after every read; the next call always seeks to an absolute
            // position anyway.
            _stream.BaseStream.Seek(0, SeekOrigin.Begin);

            return result;
        }
        /// <summary>
        /// Reads marker list.
        /// </summary>
        /// <returns></returns>
        public virtual List<Marker> ReadMarkers() => Markers;

        /// <summary>
        /// creates a new <see cref="ExpeDataReader"/> and calls <see cref="LoadFromFile(string)"/>.
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static ExpeDataReader FromFile(string filename)
        {
            ExpeDataReader result = new ExpeDataReader();
            result.LoadFromFile(filename);
            return result;
        }

        /// <summary>
        /// Disposes <see cref="_stream"/> and <see cref="_fileStream"/>
        /// </summary>
        public override void Dispose()
        {
            // The memory-mapped file in _mem is not released here, and this override does not
            // clear Channels and Markers the way the base Dispose does.
            _stream.Dispose();
            _fileStream.Dispose();
        }
        #region Not Implemented

        /// <summary>
        /// Not implemented.
        /// </summary>
        /// <param name="sample">sample to write to</param>
        /// <param name="key">marker key to write</param>
        public void AddMarker(long sample, char key) => throw new NotSupportedException();
        /// <summary>
        /// Not implemented.
        /// </summary>
        /// <param name="sample">sample to write to</param>
        /// <param name="key">marker key to write</param>
        /// <param name="note">marker note to write</param>
        public void AddMarker(long sample, char key, string note) => throw new NotSupportedException();

        #endregion
    }
}
