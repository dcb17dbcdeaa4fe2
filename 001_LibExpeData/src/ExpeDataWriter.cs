/*
 * Records acquisition data into an .exp file and an identical .exp.bak copy, and writes an .exd
 * file that holds only the footer bytes. LoadFromFile can first read an existing file's header and
 * footer through a read-only memory-mapped view, so its channels and settings can be reused.
 * Channels must be added before Initialize, which creates both files, writes a 20-byte header with
 * sample count -1 and writes the .exd. Each NewSample opens a row that WriteSample fills value by
 * value. End then patches the real count, writes the footer and closes the files. A shared lock
 * serialises the sample, marker and End calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO.MemoryMappedFiles;
using System.IO;

namespace LibExpeData
{
    /// <summary>
    /// object to write to a file with the format of ".exp"
    /// </summary>
    public class ExpeDataWriter : ExpeData
    {
        #region Properties

        /// <summary>
        /// <see cref="BinaryReader"/> to be used with <see cref="_fileStream"/> and <see cref="_mem"/>.
        /// </summary>
        protected BinaryReader _stream;

        /// <summary>
        /// <see cref="MemoryMappedFile"/> to be used to read a file while being opened and written to.
        /// </summary>
        protected MemoryMappedFile _mem;

        /// <summary>
        /// <see cref="FileStream"/> to be used to be mapped with unkown lifespan.
        /// </summary>
        protected FileStream _fileStream;

        /// <summary>
        /// <see cref="BinaryWriter"/> to write to <see cref="_expStream"/>.
        /// </summary>
        BinaryWriter _expStream;

        /// <summary>
        /// <see cref="BinaryWriter"/> to write to <see cref="_expStreamBak"/>.
        /// </summary>
        BinaryWriter _expStreamBak;

        /// <summary>
        /// <see langword="true"/> if file is open and <see cref="_stream"/> is not of a .exp file.
        /// </summary>
        public bool IsOpen { get; private set; }

        /// <summary>
        /// used to track previous sample amount to assisst with adding markers.
        /// </summary>
        uint _priorSamples = 0;

        /// <summary>
        /// Used to lock threads before writng to file.
        /// </summary>
        object _lock = new object();

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new <see cref="ExpeDataWriter"/>.
        /// </summary>
        public ExpeDataWriter()
        {
        }

        /// <summary>
        /// new <see cref="ExpeDataWriter"/> and calls <see cref="LoadFromFile(string)"/>.
        /// </summary>
        /// <param name="file">file to be opened.</param>
        public ExpeDataWriter(string file)
        {
            // Only sets FileName and FilePath when the file does not exist yet, so Initialize can
            // still create it later.
            LoadFromFile(file);
        }

        #endregion

        /// <summary>
        /// first major method to read expe file. inintializes <see cref="_stream"/>, <see cref="_mem"/> and <see cref="_fileStream"/> private members.
        /// </summary>
        /// <param name="filename"></param>
        protected virtual void ReadHeader(string filename)
        {
            // FileShare.ReadWrite lets this open a file that another handle is still writing. The
            // map name gets a fresh GUID so two maps never collide, and capacity 0 sizes the map
            // to the file's current length.
            _fileStream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

            _mem = MemoryMappedFile.CreateFromFile(_fileStream, "expeMap" + Guid.NewGuid().ToString(), 0, MemoryMappedFileAccess.Read, HandleInheritability.Inheritable, false);

            _stream = new BinaryReader(_mem.CreateViewStream(0, _fileStream.Length, MemoryMappedFileAccess.Read));


            // The header is five 4-byte floats in the order GenerateHeader writes them: ID,
            // version, channel count, sample count and sample interval.
            ID = _stream.ReadSingle();
            Version = _stream.ReadSingle();
            int channels = (int)_stream.ReadSingle();
            // Each channel costs at least 308 footer bytes (40 reserved plus a 268-byte record, as
            // CalculateFooterLength counts them). For example, a 1000-byte file claiming 4
            // channels needs 1232 bytes and is rejected before any list is built.
            if ((long)channels * 308 > _stream.BaseStream.Length) throw new ExpeDataException("Channel count exceeds the size of the file.");
            for (int i = 0; i < channels; i++)
            {
                // These are empty placeholders; ReadFooter later fills in their name, units,
                // instrument and extra bytes.
                Channels.Add(new Channel());
            }
            // A file closed by End holds the real count here. A float represents every whole count
            // exactly only up to 16,777,216.
            _sampleCount = (uint)_stream.ReadSingle();
            SampleInterval = _stream.ReadSingle();
        }
        /// <summary>
        /// Reads footer for <see cref="ExpeDataReader"/>.
        /// </summary>
        protected void ReadFooter()
        {
            // Footer fields are reached through the offset helpers rather than read in sequence.
            // The -1 on day, month and year turns 1-based stored values into offsets from
            // 0001-01-01. For example, stored 15, 3 and 2020 give 2020-03-15 when Date starts at
            // its default. For stored 31 and 4, the result is 30 April, because AddMonths clamps
            // the day.
            _stream.BaseStream.Seek(StartOfDate(), SeekOrigin.Begin);
            Date = Date.AddDays((int)_stream.ReadSingle() - 1);
            Date = Date.AddMonths((int)_stream.ReadSingle() - 1);
            Date = Date.AddYears((int)_stream.ReadSingle() - 1);
            Date = Date.AddHours((int)_stream.ReadSingle());
            Date = Date.AddMinutes((int)_stream.ReadSingle());
            Date = Date.AddSeconds((int)_stream.ReadSingle());
            // The remarks are 240 chars read straight after the six date floats. GenerateFooter
            // writes them as ASCII, so each byte decodes to one char.
            Remarks = new string(_stream.ReadChars(240));

            _markerCount = (int)_stream.ReadUInt32();
            // Each marker is a 4-byte word, so this rejects counts that could not fit before the
            // placeholders are created.
            if ((long)_markerCount * 4 > _stream.BaseStream.Length) throw new ExpeDataException("Marker count exceeds the size of the file.");

            for (int i = 0; i < _markerCount; i++) Markers.Add(new Marker());


            _stream.BaseStream.Seek(StartOfNoteCount(), SeekOrigin.Begin);

            // The note count is kept for NoteCount and footer sizing. The loop below finds notes
            // through marker keys instead.
            _noteCount = (int)_stream.ReadUInt32();

            for (int i = 0; i < MarkerCount; i++)
            {
                var marker = Markers[i];
                _stream.BaseStream.Seek(StartOfMarker(i), SeekOrigin.Begin);
                // Each marker word packs key * 1,000,000 + sample, and a key of 128 or more flags
                // a note. For example, 130,000,250 gives sample 250 and key 130, which becomes key
                // 2 with a note. This mirrors the packing in GenerateFooter.
                uint mark = _stream.ReadUInt32();
                marker.Sample = (uint)(mark % 1000000);
                int key = (int)(mark / 1000000);
                if (key < 128)
                {
                    marker.Key = key;
                    continue;
                }
                marker.Key = key - 128;
                // The note slot is indexed by Key - 1, not by the marker's position in the list,
                // which matches where GenerateFooter stores the note.
                long notePos = StartOfMarkerNote(marker.Key - 1);
                _stream.BaseStream.Seek(notePos, SeekOrigin.Begin);
                char[] chars = _stream.ReadChars(256);
                marker.Note = new string(chars);
            }

            for (int i = 0; i < Channels.Count; i++)
            {
                // Each record follows the Channel.ToByteArray layout (24 + 16 + 32 + 196 bytes).
                // Trim removes the space padding added on write.
                _stream.BaseStream.Seek(StartOfChannelDetails(i), SeekOrigin.Begin);
                Channels[i].Name = Encoding.ASCII.GetString(_stream.ReadBytes(24)).Trim();
                Channels[i].Units = Encoding.ASCII.GetString(_stream.ReadBytes(16)).Trim();
                Channels[i].Instrument = Encoding.ASCII.GetString(_stream.ReadBytes(32)).Trim();
                Channels[i].Extra = _stream.ReadBytes(196);
            }

            _stream.BaseStream.Seek(StartOfVariableLength(), SeekOrigin.Begin);
            VariableLength = _stream.ReadInt32();

            // The stored length is clamped to the bytes left in the view, so an oversized length
            // cannot read past the end. The text found there is appended to the 240-char remarks.
            _stream.BaseStream.Seek(StartOfExtendedRemarks(), SeekOrigin.Begin);
            int extraSize = _stream.ReadInt32();
            Remarks += new string(_stream.ReadChars((int)Math.Min(extraSize, _stream.BaseStream.Length - _stream.BaseStream.Position)));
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

            // Every read seeks to an absolute offset from StartOfSample, so resetting to 0
            // afterwards does not affect later reads.
            _stream.BaseStream.Seek(StartOfSample(channel, sample), SeekOrigin.Begin);

            float result = _stream.ReadSingle();
            _stream.BaseStream.Seek(0, SeekOrigin.Begin);
            return result;

        }

        /// <summary>
        /// Loads file into either <see cref="ExpeDataReader"/> or <see cref="IncompleteExpeDataReader"/>.
        /// </summary>
        /// <param name="filename">file to load</param>
        public virtual void LoadFromFile(string filename)
        {
            // Splits the path into FilePath and FileName, which Initialize later reuses to name
            // the .exp, .exp.bak and .exd files.
            SetFileInfo(filename);

            string path = Path.Combine(FilePath, FileName);

            if (File.Exists(path))
            {
                ReadHeader(path);
                ReadFooter();
            }
        }

        /// <summary>
        /// initializes writer.
        /// </summary>
        public void Initialize()
        {
            // Returns without error when no name is set or a session is already running. IsOpen is
            // set only after initialize succeeds, so a throw there leaves the writer closed.
            if (string.IsNullOrEmpty(FileName)) return;
            if (IsOpen) return;

            initialize();
            IsOpen = true;

        }
        private void initialize()
        {
            // This start time goes into the .exd footer written below. End replaces it with the
            // end time.
            Date = DateTime.Now;
            // A loaded file leaves _stream set. In that case its marker and count state is cleared
            // so the new recording does not inherit them, while its channels are kept.
            if (_stream != null)
            {
                _markerCount = 0;
                _noteCount = 0;
                _sampleCount = 0;
                Markers.Clear();
            }
            // The loaded file is unmapped and closed first, because the same path may be recreated
            // with FileMode.Create just below.
            ReleaseReadStreams();

            // ChangeExtension replaces any extension. For example, FileName run1.dat gives
            // run1.exp and run1.exp.bak.
            var filePath = Path.ChangeExtension(Path.Combine(FilePath, FileName), ".exp");
            var filePathBak = Path.ChangeExtension(Path.Combine(FilePath, FileName), ".exp.bak");
            // The main file allows shared reading so it can be viewed while recording, while the
            // backup is opened exclusively.
            FileStream _fs = new FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.Read);
            FileStream _fsBak = new FileStream(filePathBak, FileMode.Create, FileAccess.ReadWrite, FileShare.None);

            _expStream = new BinaryWriter(_fs);
            _expStreamBak = new BinaryWriter(_fsBak);

            // The header carries -1 as its sample count until End. WriteBackup stores the footer
            // as it stands at the start.
            WriteHeader();
            WriteBackup();
        }

        /// <summary>
        /// Ends file session. reinitialization will generate unexpectected results.
        /// </summary>
        /// <param name="ClearChannels"><see langword="true"/> will clear channels downloaded from previous sesssion for <see cref="ExpeDataWriter"/>.</param>
        public void End(bool ClearChannels = true)
        {
            // Holding the lock keeps any WriteSample from running while the footer is written and
            // the streams close. Clearing IsOpen first makes a repeated End return immediately.
            lock (_lock)
            {
                if (!IsOpen) return;
                IsOpen = false;
                end();
                // Passing false keeps Channels and Remarks, so a later Initialize records again
                // with the same layout.
                if (ClearChannels)
                {
                    Remarks = string.Empty;
                    Channels.Clear();
                }
            }
        }
        private void end()
        {
            // The count and footer are written while both streams are still open. Markers and
            // counters are reset only after GenerateFooter has serialised them.
            UpdateSampleCount();
            Date = DateTime.Now;
            WriteFooter();

            _expStream.Flush();
            _expStream.Close();
            _expStreamBak.Flush();
            _expStreamBak.Close();
            _markerCount = 0;
            _noteCount = 0;
            _sampleCount = 0;
            Markers.Clear();
        }

        /// <summary>
        /// writes a channel's information
        /// </summary>
        /// <param name="name">Channels name. Truncated to 24 bytes.</param>
        /// <param name="instrument">Channels instrument details. Truncated to 32 bytes.</param>
        /// <param name="units">Channels Units. Truncated to 12 bytes.</param>
        public void WriteChannel(string name, string instrument, string units)
        {
            // The field widths are applied only when Channel.ToByteArray serialises the footer,
            // not here.
            WriteChannel(new Channel { Name = name, Instrument = instrument, Units = units });
        }
        /// <summary>
        /// Write's pre constructed <see cref="Channel"/>.
        /// </summary>
        /// <param name="newChannel"></param>
        public void WriteChannel(Channel newChannel)
        {
            // The header already records the channel count, and sample and footer offsets depend
            // on it, so the list is frozen once the file is open.
            if (IsOpen)
            {
                throw new ExpeDataException("Cannot modify channel list after ExpeDataWriter has been initialized.");
            }
            Channels.Add(newChannel);
        }
        /// <summary>
        /// Call immediatly, before <see cref="WriteSample(int, float)"/> to make room for the sample.
        /// </summary>
        public void NewSample()
        {
            lock (_lock)
            {
                if (!IsOpen)
                {
                    throw new ExpeDataException("Cannot modify sample data before initializing file.");
                }
                // Opens the next row. For example, after three calls WriteSample targets row index
                // 2.
                _sampleCount++;

            }
        }
        /// <summary>
        /// Writes sample.
        /// </summary>
        /// <param name="channel">Channel to write at.</param>
        /// <param name="value">Sample value.</param>
        public void WriteSample(int channel, float value)
        {
            lock (_lock)
            {
                if (!IsOpen)
                {
                    throw new ExpeDataException("Cannot modify sample data before initializing file.");
                }
                // This guarantees that row index SampleCount - 1 is not negative. Only the lower
                // bound of the channel index is checked here.
                if (SampleCount < 1)
                {
                    throw new ExpeDataException("must call NewSample() before writing a new sample");
                }
                if (channel < 0)
                {
                    throw new ExpeDataException("Invalid channel");
                }

                // Both files receive the value and are flushed after every write, so readers of
                // the shared .exp see current data during recording.
                _expStream.BaseStream.Seek(StartOfSample(channel, SampleCount - 1), SeekOrigin.Begin);
                _expStream.Write(value);
                _expStream.Flush();

                _expStreamBak.BaseStream.Seek(StartOfSample(channel, SampleCount - 1), SeekOrigin.Begin);
                _expStreamBak.Write(value);
                _expStreamBak.Flush();

            }
        }

        /// <summary>
        /// Writes a marker to <see cref="ExpeData.Markers"/>.
        /// </summary>
        /// <param name="marker">Constructed <see cref="Marker"/> class.</param>
        public void WriteMarker(Marker marker)
        {
            lock (_lock)
            {
                // The sample is stored relative to the total added by UpdatePriorSampleCount. For
                // example, with prior 500, a marker at 620 is stored as 120.
                marker.Sample -= _priorSamples;
                Markers.Add(marker);
                // This uses the same whitespace test as GenerateFooter, so NoteCount matches the
                // number of 256-byte note slots the footer reserves.
                if (!string.IsNullOrWhiteSpace(marker.Note)) _noteCount++;
            }
        }

        /// <summary>
        /// Updates <see cref="_priorSamples"/> by adding <see cref="ExpeData.SampleCount"/>.
        /// </summary>
        public void UpdatePriorSampleCount() => _priorSamples += _sampleCount;

        #region File Writing

        /// <summary>
        /// Both files get identical header bytes at offset 0.
        /// </summary>
        private void WriteHeader()
        {
            _expStream.BaseStream.Seek(0, SeekOrigin.Begin);
            _expStream.Write(GenerateHeader());
            _expStream.Flush();

            _expStreamBak.BaseStream.Seek(0, SeekOrigin.Begin);
            _expStreamBak.Write(GenerateHeader());
            _expStreamBak.Flush();


        }

        /// <summary>
        /// Both files get the same footer bytes, placed at StartOfAncillary.
        /// </summary>
        private void WriteFooter()
        {
            _expStream.BaseStream.Seek(StartOfAncillary(), SeekOrigin.Begin);
            _expStream.Write(GenerateFooter());
            _expStream.Flush();

            _expStreamBak.BaseStream.Seek(StartOfAncillary(), SeekOrigin.Begin);
            _expStreamBak.Write(GenerateFooter());
            _expStreamBak.Flush();
        }

        /// <summary>
        /// Writes backup file with only ancillary data.
        /// </summary>
        public void WriteBackup()
        {
            // The .exd holds only the footer bytes, so each offset in it is the .exp offset minus
            // StartOfAncillary. IncompleteExpeDataReader reads it on that basis.
            string path = Path.ChangeExtension(Path.Combine(FilePath, FileName), ".exd");

            if (File.Exists(path))
            {
                File.Delete(path);
            }


            BinaryWriter writer = new BinaryWriter(File.Open(path, FileMode.Create, FileAccess.Write, FileShare.Read));

            writer.Write(GenerateFooter());
            writer.Flush();
            writer.Close();
        }

        void UpdateSampleCount()
        {
            // Offset 12 is the sample-count float in the GenerateHeader layout, and this
            // overwrites the -1 placeholder. End flushes the streams after WriteFooter.
            _expStream.BaseStream.Seek(12, SeekOrigin.Begin);
            _expStream.Write((float)SampleCount);

            _expStreamBak.BaseStream.Seek(12, SeekOrigin.Begin);
            _expStreamBak.Write((float)SampleCount);


        }

        byte[] GenerateHeader()
        {
            // Five floats in machine byte order: a constant ID of 1003, then version, channel
            // count, sample count -1 and sample interval.
            byte[] header = new byte[20];
            BitConverter.GetBytes(1003f).CopyTo(header, 0);
            BitConverter.GetBytes(Version).CopyTo(header, 4);
            BitConverter.GetBytes((float)ChannelCount).CopyTo(header, 8);
            BitConverter.GetBytes(-1f).CopyTo(header, 12);
            BitConverter.GetBytes(SampleInterval).CopyTo(header, 16);

            return header;
        }

        byte[] GenerateFooter()
        {
            // Each position inside the buffer is an offset helper's value minus StartOfAncillary,
            // so the buffer can be written at that file offset unchanged.
            byte[] footer = new byte[CalculateFooterLength()];

            long start = StartOfAncillary();

            // The first 40 bytes per channel stay zero, since a new array is already zeroed.
            Array.Copy(new byte[40 * ChannelCount], 0, footer, 0, 40 * ChannelCount);
            BitConverter.GetBytes((float)Date.Day).CopyTo(footer, StartOfDate() - start);
            BitConverter.GetBytes((float)Date.Month).CopyTo(footer, StartOfDate() + 4 - start);
            BitConverter.GetBytes((float)Date.Year).CopyTo(footer, StartOfDate() + 8 - start);
            BitConverter.GetBytes((float)Date.Hour).CopyTo(footer, StartOfDate() + 12 - start);
            BitConverter.GetBytes((float)Date.Minute).CopyTo(footer, StartOfDate() + 16 - start);
            BitConverter.GetBytes((float)Date.Second).CopyTo(footer, StartOfDate() + 20 - start);

            string remarks = Remarks;
            string extra = string.Empty;

            // Remarks are split between the fixed field and the extended section. For example, 300
            // chars give 240 in the fixed field and 60 extra, and CalculateFooterLength grows by
            // 60.
            if (remarks.Length < 240)
            {
                remarks = Remarks.PadRight(240);
            }
            else if (remarks.Length > 240)
            {
                remarks = Remarks.Substring(0, 240);
                extra = Remarks.Substring(240);
            }


            Array.Copy(Encoding.ASCII.GetBytes(remarks), 0, footer, StartOfRemarks() - start, 240);
            // The marker count sits right after the 240 remark bytes, where ReadFooter expects it.
            Array.Copy(BitConverter.GetBytes((uint)MarkerCount), 0, footer, StartOfRemarks() + 240 - start, 4);


            for (int i = 0; i < MarkerCount; i++)
            {
                if (!string.IsNullOrWhiteSpace(Markers[i].Note))
                {
                    // Adding 128 to the key flags that a note exists. For example, key 2 at sample
                    // 250 packs to 130,000,250. The note is padded or cut to 256 chars and stored
                    // in the slot for Key - 1.
                    uint mark = (uint)((Markers[i].Key + 128) * 1e+6) + Markers[i].Sample;
                    BitConverter.GetBytes(mark).CopyTo(footer, StartOfMarker(i) - start);

                    string note = Markers[i].Note;

                    if (note.Length < 256)
                    {
                        note = Markers[i].Note.PadRight(256);
                    }
                    else if (note.Length > 256)
                    {
                        note = Markers[i].Note.Substring(0, 256);
                    }


                    byte[] n = Encoding.ASCII.GetBytes(note.ToCharArray());

                    long pos = StartOfMarkerNote(Markers[i].Key - 1);
                    Array.Copy(n, 0, footer, pos - start, 256);
                    continue;
                }

                // Without a note the word is key * 1,000,000 + sample, so ReadFooter sees a key
                // below 128.
                uint noNote = (uint)((Markers[i].Key) * 1e+6) + Markers[i].Sample;
                BitConverter.GetBytes(noNote).CopyTo(footer, StartOfMarker(i) - start);

            }
            BitConverter.GetBytes((uint)NoteCount).CopyTo(footer, StartOfNoteCount() - start);
            // The 4 bytes just before the first channel record hold the channel count as an
            // unsigned integer.
            BitConverter.GetBytes((uint)ChannelCount).CopyTo(footer, StartOfChannelDetails(0) - 4 - start);


            for (int i = 0; i < ChannelCount; i++)
            {
                // Each channel writes its 268-byte ToByteArray record at its own offset.
                Channels[i].ToByteArray().CopyTo(footer, StartOfChannelDetails(i) - start);
            }

            string name = FileName;
            string path = FilePath;

            // The name is fitted to 64 chars and the path to 128, and together they fill the
            // single 192-byte block that ReadFooter splits back at StartOfFilePath.
            if (FileName.Length < 64) name = FileName.PadRight(64);
            if (FileName.Length > 64) name = FileName.Substring(0, 64);

            if (FilePath.Length < 128) path = FilePath.PadRight(128);
            if (FilePath.Length > 128) path = FilePath.Substring(0, 128);

            // The 8-byte 192 starts 4 bytes before the name. On little-endian machines the name
            // copy overwrites its zero high half, which leaves a 4-byte length.
            BitConverter.GetBytes(192L).CopyTo(footer, StartOfFileName() - start - 4);
            Array.Copy(Encoding.ASCII.GetBytes(name + path), 0, footer, StartOfFileName() - start, 192);


            if (!String.IsNullOrEmpty(extra))
            {

                // The same overlap applies here. Each 8-byte length is followed by data copied 4
                // bytes in, which leaves 4-byte counts that a ReadInt32 can read.
                BitConverter.GetBytes((long)extra.Length).CopyTo(footer, StartOfExtendedRemarks() - start);
                Array.Copy(Encoding.ASCII.GetBytes(extra), 0, footer, StartOfExtendedRemarks() + 4 - start, extra.Length);
                BitConverter.GetBytes((long)FileName.Length).CopyTo(footer, StartOfExtendedRemarks() + 4 + extra.Length - start);
                Array.Copy(Encoding.ASCII.GetBytes(FileName), 0, footer, StartOfExtendedRemarks() + 8 + extra.Length - start, FileName.Length);
            }
            else
            {
                // With no extra text the extended length is 0, and the original file name follows
                // immediately at +4.
                BitConverter.GetBytes(0L).CopyTo(footer, StartOfExtendedRemarks() - start);
                BitConverter.GetBytes((long)FileName.Length).CopyTo(footer, StartOfExtendedRemarks() + 4 - start);
                Array.Copy(Encoding.ASCII.GetBytes(FileName), 0, footer, StartOfExtendedRemarks() + 8 - start, FileName.Length);
            }


            return footer;

        }

        int CalculateFooterLength()
        {
            // This sums the footer sections in write order. For example, 2 channels, 1 marker with
            // a note, 100-char remarks and an 8-char FileName give 268 + 80 + 4 + 260 + 540 + 204
            // + 196 + 4 + 4 + 8 = 1568 bytes.
            int length = 268;
            length += 40 * ChannelCount;
            length += 4 * MarkerCount;
            length += 4 + (256 * NoteCount);
            length += 4 + 268 * ChannelCount;
            length += 204;
            length += 196;
            length += 4;
            if (Remarks.Length > 240) length += Remarks.Length - 240;
            length += 4;
            length += FileName.Length;

            return length;
        }
        #endregion

        /// <summary>
        /// Used in conjuntion with <see cref="LoadFromFile(string)"/> to generate filepath and filename.
        /// </summary>
        /// <param name="file"></param>
        public void SetFileInfo(string file)
        {
            // GetDirectoryName returns null, for example for a root path. An empty string keeps
            // the later Path.Combine calls valid.
            FilePath = Path.GetDirectoryName(file);
            if (FilePath == null) FilePath = string.Empty;
            FileName = Path.GetFileName(file);

        }

        /// <summary>
        /// Ends writing and releases streams.
        /// </summary>
        public override void Dispose()
        {
            // End runs first so the footer is written and the files are closed. Only then are the
            // read and write handles disposed.
            End(true);
            ReleaseStreams();
        }

        void ReleaseStreams()
        {
            ReleaseReadStreams();
            ReleaseWriteStreams();
        }
        void ReleaseReadStreams()
        {
            // Each handle is null-checked because which ones exist depends on whether a file was
            // loaded and whether Initialize ran.
            if (_fileStream != null) _fileStream.Dispose();
            if (_stream != null) _stream.Dispose();
            if (_mem != null) _mem.Dispose();
        }
        void ReleaseWriteStreams()
        {
            if (_expStream != null) _expStream.Dispose();
            if (_expStreamBak != null) _expStreamBak.Dispose();
        }
    }
}
