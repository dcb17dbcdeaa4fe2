/*
 * Reads, edits and rewrites a recorded-data file through a read/write memory mapping of the whole
 * file, with one view stream shared by a reader and a writer. LoadFromFile opens the mapping,
 * reads the 20-byte header and then the footer. The footer comes from the same file or, when the
 * header marks the file as truncated, from a companion .exd file laid out as the footer alone.
 * Sample writes are held in a per-channel dictionary that ReadSample consults before the mapped
 * data. Save either pushes those pending values into the mapped file in place, or builds header,
 * data and footer anew into a temporary .expp file and moves it over the target. PreProcessFile
 * gathers date, remarks and channel count into an ExpeMetaData, which the second FromFile overload
 * applies before loading.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.MemoryMappedFiles;
using System.Linq;
using System.Text;

namespace LibExpeData
{
    /// <summary>
    /// Describes an Experimental Data file
    /// </summary>
    public class ExpeDataFile : ExpeData
    {
        #region privates
        /// <summary>
        /// True once a file has been loaded; the channel list can no longer be modified
        /// </summary>
        private bool _isLoaded = false;
        /// <summary>
        /// Tracks if there are any new samples written to this file, which changes how to save them
        /// </summary>
        private bool _hasNewSamples;
        /// <summary>
        /// Tracks if there is preprocessed data for this file
        /// </summary>
        private bool _hasPreProcData = false;

        /// <summary>
        /// Reader and writer both wrap _mmvs, so they share one position; each access either seeks
        /// first or relies on where the previous read left the stream.
        /// </summary>
        private BinaryReader _inStream;
        private BinaryWriter _outStream;

        /// <summary>
        /// The mapping and its view stay open from a successful load until Dispose or a save cycles
        /// them; ReadSample and in-place saves need them open.
        /// </summary>
        private MemoryMappedFile _mem;
        private MemoryMappedViewStream _mmvs;
        /// <summary>
        /// Tracks if the MemoryMappedStreams are open at the moment
        /// </summary>
        private bool _areStreamsOpen = false;
        /// <summary>
        /// The name of the ExD file if found
        /// </summary>
        private string _exdFile;
        /// <summary>
        /// Holds samples modified after open
        /// </summary>
        private Dictionary<int, Dictionary<long, float>> _modifiedSamples;
        #endregion

        /// <summary>
        /// Date starts as new DateTime(), which equals DateTime.MinValue; ReadFooter decodes the
        /// stored date only while Date still has that value, so preset metadata can take
        /// precedence.
        /// </summary>
        public ExpeDataFile()
        {
            Markers = new List<Marker>();
            Channels = new List<Channel>();
            Date = new System.DateTime();
            _modifiedSamples = new Dictionary<int, Dictionary<long, float>>();
        }

        /// <summary>
        /// Loads with no preprocessed data; failures surface as FileNotFoundException or
        /// ExpeDataException from LoadFromFile.
        /// </summary>
        public static ExpeDataFile FromFile(string filename)
        {
            ExpeDataFile newFile = new ExpeDataFile();
            newFile.LoadFromFile(filename);
            return newFile;
        }

        /// <summary>
        /// Metadata is applied only when it has a year, and before LoadFromFile. The preset Date,
        /// Remarks and placeholder channels then make ReadHeader keep the channel list, and
        /// ReadFooter skip the date, keep non-empty remarks and skip markers, channel details, user
        /// variables and names.
        /// </summary>
        public static ExpeDataFile FromFile(string filename, ExpeMetaData preProcData)
        {
            ExpeDataFile newFile = new ExpeDataFile();
            if (preProcData.Year.HasValue)
            {
                newFile._hasPreProcData = true;
                newFile.ReadPreProcessedData(preProcData);
            }
            newFile.LoadFromFile(filename);
            return newFile;
        }

        #region Lifecycle Functions
        /// <summary>
        /// Opens resources necessary to work with file streams
        /// </summary>
        /// <remarks>
        /// Also sets _areStreamsOpen to true
        /// </remarks>
        private void OpenStreams()
        {
            // The map is left unnamed, so instances mapping files of the same name do not
            // conflict.
            _mem = MemoryMappedFile.CreateFromFile(FilePath + Path.DirectorySeparatorChar + FileName, FileMode.Open, null, 0, MemoryMappedFileAccess.ReadWrite);
            // Offset 0 and size 0 make the view cover the whole file, which MaxChannelCount and
            // EnsureAvailable use as the bound.
            _mmvs = _mem.CreateViewStream(0, 0, MemoryMappedFileAccess.ReadWrite);
            _inStream = new BinaryReader(_mmvs);
            _outStream = new BinaryWriter(_mmvs);

            _areStreamsOpen = true;
        }

        /// <summary>
        /// Releases resources that are allocated by OpenStreams
        /// </summary>
        /// <remarks>
        /// Also sets _areStreamsOpen to false
        /// </remarks>
        private void ReleaseStreams()
        {
            // Each resource is disposed only if it was created, so this can run after a partial
            // OpenStreams or before any open without a null reference.
            if (_inStream != null) _inStream.Dispose();
            if (_outStream != null) _outStream.Dispose();
            if (_mmvs != null) _mmvs.Dispose();
            if (_mem != null) _mem.Dispose();

            _areStreamsOpen = false;
        }
        #endregion

        #region Read Functions
        /// <summary>
        /// Header is five 4-byte floats read in order from the start of the freshly opened view:
        /// ID, version, channel count, sample count and sample interval.
        /// </summary>
        private void ReadHeader()
        {
            ID = _inStream.ReadSingle();
            Version = _inStream.ReadSingle();
            // Channel count is stored as a float and truncated to an int.
            int chanCount = (int)_inStream.ReadSingle();
            float sampleCount = _inStream.ReadSingle();
            // A negative or impossible channel count is reported as EndOfStreamException, which
            // LoadFromFile and PreProcessFile turn into a truncated-footer ExpeDataException.
            if (chanCount < 0 || chanCount > MaxChannelCount(sampleCount < 0))
            {
                throw new EndOfStreamException();
            }
            // Channels already present, added with WriteChannel or as preprocessed placeholders,
            // are kept, and the header's count is then not applied.
            if (Channels.Count == 0)
            {
                for (int i = 0; i < chanCount; i++)
                {
                    Channels.Add(new Channel());
                }
            }
            // A negative stored count marks a truncated file, and the count is derived from the
            // file size instead: a 4020-byte file with 10 channels gives (4020-20)/40 = 100
            // samples, dropping any partial last sample.
            if (sampleCount < 0)
            {
                IsTruncated = true;
                FileInfo fI = new FileInfo(FilePath + @"\" + FileName);
                _sampleCount = (uint)((fI.Length - 20) / (4 * chanCount));
            }
            else
            {
                _sampleCount = (uint)sampleCount;
            }
            SampleInterval = _inStream.ReadSingle();
        }

        /// <summary>
        /// Upper bound on the channel count: one 4-byte value per channel after the 20-byte header,
        /// e.g. a 1020-byte view allows 250. For a truncated file with a companion .exd the larger
        /// of that space and the .exd size is used; HasExdFile also records _exdFile here.
        /// </summary>
        private long MaxChannelCount(bool truncated)
        {
            long available = _mmvs.Length - 20;
            if (truncated && HasExdFile())
                available = Math.Max(available, new FileInfo(_exdFile).Length);
            return available / 4;
        }

        /// <summary>
        /// Guards a length read from the file before it is used: a negative count or one beyond the
        /// bytes left throws EndOfStreamException instead of allocating or reading past the end.
        /// </summary>
        private static void EnsureAvailable(BinaryReader stream, long byteCount)
        {
            if (byteCount < 0 || byteCount > stream.BaseStream.Length - stream.BaseStream.Position)
                throw new EndOfStreamException();
        }

        /// <summary>
        /// Decodes the footer from the date block onward; the caller must have positioned
        /// footerStream at StartOfDate. Offsets come from the StartOf* helpers, which depend on
        /// counts read earlier, so fields are read in layout order. For a truncated file
        /// StartOfAncillary is 0, which makes the same offsets relative to the start of the .exd
        /// stream.
        /// </summary>
        private void ReadFooter(BinaryReader footerStream)
        {
            // Date differs from MinValue when it was preset, for example by preprocessed data;
            // seeking to StartOfRemarks then skips the 24 date bytes.
            if (Date != DateTime.MinValue)
            {
                // We need to get to the RemarkStart either way...
                footerStream.BaseStream.Seek(StartOfRemarks(), SeekOrigin.Begin);
            }
            else
            {
                // Starting from MinValue, the first day of year 1, adding day-1 days, month-1
                // months and year-1 years lands on the stored day, month and year.
                Date = Date.AddDays((int)footerStream.ReadSingle() - 1);
                Date = Date.AddMonths((int)footerStream.ReadSingle() - 1);
                Date = Date.AddYears((int)footerStream.ReadSingle() - 1);
                Date = Date.AddHours((int)footerStream.ReadSingle());
                Date = Date.AddMinutes((int)footerStream.ReadSingle());
                Date = Date.AddSeconds((int)footerStream.ReadSingle());
            }
            // The fixed 240-character remark field is read in both branches to keep the stream
            // aligned, but replaces Remarks only when none were preset.
            string buffer = new string(footerStream.ReadChars(240));
            if (Remarks.Length == 0)
            {
                Remarks = buffer;
            }


            if (!_hasPreProcData)
            {
                // And the meat of the file - handle these items only if we don't already have them - PreProc
                // preferentially supersedes ReadFooter, but we may need to go through ReadFooter to get to the saved portion if we
                // (for example) have close knowledge of the file structure but not all of the metadata
                _markerCount = (int)footerStream.ReadUInt32();
                // Checks that every marker slot fits before allocating one Marker per slot, so a
                // corrupt count fails as EndOfStreamException.
                EnsureAvailable(footerStream, (long)_markerCount * 4);
                for (int i = 0; i < _markerCount; i++)
                {
                    Markers.Add(new Marker());
                }
                // Skips the marker slots to read the note count first, since decoding each marker
                // needs _noteCount to tell a noted key from a plain one.
                footerStream.BaseStream.Seek(StartOfNoteCount(), SeekOrigin.Begin);
                _noteCount = (int)footerStream.ReadUInt32();
                for (int mark = 0; mark < MarkerCount; mark++)
                {
                    Marker curMarker = Markers[mark];
                    footerStream.BaseStream.Seek(StartOfMarker(mark), SeekOrigin.Begin);
                    uint markInfo = footerStream.ReadUInt32();
                    // Each marker is one uint holding key times one million plus sample: 130000250
                    // gives sample 250 and key 130.
                    curMarker.Sample = (uint)(markInfo % 1e6);
                    int key = (int)(markInfo / 1e6);
                    // Keys of 128 and above carry a note number key-128, unless that number
                    // exceeds the note count, in which case the raw key is kept with no note. With
                    // three notes, key 130 becomes Key 2 with its note read from slot 1; key 200
                    // gives 72 > 3, so Key stays 200.
                    if (key < 128 || key - 128 > _noteCount)
                    {
                        curMarker.Key = key;
                    }
                    else
                    {
                        curMarker.Key = key - 128;
                        long markNoteStart = StartOfMarkerNote(curMarker.Key - 1);
                        footerStream.BaseStream.Seek(markNoteStart, SeekOrigin.Begin);
                        // Notes are fixed 256-character fields and keep any trailing padding.
                        char[] message = footerStream.ReadChars(256);
                        curMarker.Note = new string(message);
                    }
                }


                // Each descriptor is 268 bytes (24 name, 16 units, 32 instrument, 196 extra), with
                // the text fields trimmed. After the last one the stream sits at the user
                // variables, so no seek precedes them.
                for (int chanNum = 0; chanNum < Channels.Count; chanNum++)
                {
                    footerStream.BaseStream.Seek(StartOfChannelDetails(chanNum), SeekOrigin.Begin);
                    Channels[chanNum].Name = Encoding.ASCII.GetString(footerStream.ReadBytes(24)).Trim();
                    Channels[chanNum].Units = Encoding.ASCII.GetString(footerStream.ReadBytes(16)).Trim();
                    Channels[chanNum].Instrument = Encoding.ASCII.GetString(footerStream.ReadBytes(32)).Trim();
                    Channels[chanNum].Extra = footerStream.ReadBytes(196);
                }


                // Fixed block of 50 floats, the 200 bytes StartOfVariableLength adds after the
                // channel descriptors.
                UserVars = new float[50];
                for (int i = 0; i < 50; i++)
                {
                    UserVars[i] = footerStream.ReadSingle();
                }
                footerStream.BaseStream.Seek(StartOfVariableLength(), SeekOrigin.Begin);
                // The variable list is length-prefixed, and that length also moves
                // StartOfFileName, so it must be read before seeking there.
                VariableLength = footerStream.ReadInt32();
                EnsureAvailable(footerStream, VariableLength);
                VariableList = new string(footerStream.ReadChars(VariableLength));
                // StartOfFileName lies 4 bytes past the end of the list; GenerateFooter puts the
                // combined name and path length, 192, in that gap.
                footerStream.BaseStream.Seek(StartOfFileName(), SeekOrigin.Begin);
                // These overwrite FileName and FilePath with the stored, padded fields;
                // LoadFromFile calls SetFileName again afterwards to restore the real location.
                FileName = new string(footerStream.ReadChars(64));
                footerStream.BaseStream.Seek(StartOfFilePath(), SeekOrigin.Begin);
                FilePath = new string(footerStream.ReadChars(128));

                // After the 128-character path the stream is at StartOfExtendedRemarks; the
                // length-prefixed extended text is appended to the 240-character remark.
                int extraSize = footerStream.ReadInt32();
                EnsureAvailable(footerStream, extraSize);
                Remarks += new string(footerStream.ReadChars(extraSize));
                // The original name is optional and is read only when bytes remain after the
                // extended remarks.
                if (footerStream.BaseStream.Position < footerStream.BaseStream.Length)
                {
                    int originalNameLength = footerStream.ReadInt32();
                    EnsureAvailable(footerStream, originalNameLength);
                    OriginalFileName = new string(footerStream.ReadChars(originalNameLength));
                }

            }
        }

        /// <summary>
        /// Order matters: SetFileName comes before OpenStreams because the mapping path is built
        /// from FileName and FilePath, and ReadHeader comes before the footer because its counts
        /// feed every offset. _isLoaded is set before reading, so WriteChannel is refused even if
        /// the load then fails.
        /// </summary>
        public virtual void LoadFromFile(string filename)
        {
            // Validate the file exists
            if (!File.Exists(filename))
            {
                throw new System.IO.FileNotFoundException();
            }
            SetFileName(filename);
            _isLoaded = true;

            try
            {
                OpenStreams();

                // Master sequence to control order we proceed through the file
                ReadHeader();

                // A truncated file has no footer in place; it is read from the .exd file when one
                // exists, otherwise only the header is read.
                if (!IsTruncated)
                {
                    _mmvs.Seek(StartOfDate(), SeekOrigin.Begin);
                    ReadFooter(_inStream);
                }
                else if (HasExdFile())
                {
                    ReadExdFile();
                }
            }
            catch (EndOfStreamException)
            {
                // On these two failures the mapping is released before rethrowing; after a
                // successful load it stays open for reads and saves.
                ReleaseStreams();
                throw new ExpeDataException("Unable to open " + filename + ", footer is missing or truncated.");
            }
            catch (IOException e)
            {
                ReleaseStreams();
                throw new ExpeDataException("Error while opening " + filename + ": " + e.Message);
            }

            // ReadFooter may have replaced FileName and FilePath with the stored fields, so the
            // real path is set again for Save and OpenStreams.
            SetFileName(filename);
            // A freshly loaded file counts as having no appended samples.
            MarkStatusAsClean();
        }

        /// <summary>
        /// Uses a throwaway instance. The metadata fields stay null unless the file has its footer
        /// in place, or is truncated with no .exd, and PreProcessFileDate returns something other
        /// than MinValue.
        /// </summary>
        public static ExpeMetaData PreProcessFile(string filename)
        {
            ExpeMetaData expeMetaData = new ExpeMetaData();
            ExpeDataFile tempFile = new ExpeDataFile();
            try
            {
                tempFile.SetFileName(filename);
                tempFile.OpenStreams();
                tempFile.ReadHeader();

                if (!tempFile.IsTruncated || (tempFile.IsTruncated && !tempFile.HasExdFile()))
                {
                    System.DateTime date = tempFile.PreProcessFileDate();
                    if (date != DateTime.MinValue)
                    {
                        expeMetaData.Year = date.Year;
                        expeMetaData.Month = date.Month;
                        expeMetaData.Day = date.Day;
                        expeMetaData.Hour = date.Hour;
                        expeMetaData.Minute = date.Minute;
                        expeMetaData.Second = date.Second;

                        string remarks = tempFile.PreProcessRemarks();
                        if (remarks.Length > 0)
                        {
                            expeMetaData.Remarks = remarks;
                        }
                        string extendedRemarks = tempFile.PreProcessExtendedRemarks();
                        if (extendedRemarks.Length > 0)
                        {
                            expeMetaData.ExtendedRemarks = extendedRemarks;
                        }

                        // Both channel counts come from the header, since the footer's channel
                        // block is not read here.
                        expeMetaData.HeaderChannelCount = tempFile.ChannelCount;
                        expeMetaData.FooterChannelCount = (uint)tempFile.ChannelCount;
                    }
                }
            }
            catch (EndOfStreamException)
            {
                // EndOfStreamException and ArgumentException are rethrown as ExpeDataException;
                // other exceptions pass through unchanged.
                throw new ExpeDataException("Unable to open " + filename + ", footer is missing or truncated.");
            }
            catch (ArgumentException ae)
            {
                throw new ExpeDataException("Error while opening " + filename + ": " + ae.Message);
            }
            finally
            {
                // Runs on success and on failure, so the temporary instance never leaves the file
                // mapped.
                tempFile.ReleaseStreams();
            }

            return expeMetaData;
        }

        /// <summary>
        /// Reads day, month and year first and falls back if any is exactly 0. Otherwise all six
        /// floats are decoded again from StartOfDate, and a date that cannot be built, or lies
        /// outside 1900 to 2500, also falls back. The fallback derives a time from the file's last
        /// write time minus the recording length.
        /// </summary>
        private System.DateTime PreProcessFileDate()
        {
            bool shouldCalculateDate = true;
            // new DateTime() equals DateTime.MinValue, which PreProcessFile treats as no date.
            System.DateTime calcDate = new DateTime();
            _mmvs.Seek(StartOfDate(), SeekOrigin.Begin);
            // A zero day, month or year cannot form a valid date, so any of these being 0 selects
            // the fallback without decoding.
            for (int i = 0; i < 3; i++)
            {
                if (_inStream.ReadSingle() == 0)
                {
                    shouldCalculateDate = false;
                    break;
                }
            }
            try
            {
                if (shouldCalculateDate)
                {
                    _mmvs.Seek(StartOfDate(), SeekOrigin.Begin);
                    int day = (int)_inStream.ReadSingle();
                    int month = (int)_inStream.ReadSingle();
                    int year = (int)_inStream.ReadSingle();
                    int hour = (int)_inStream.ReadSingle();
                    int minute = (int)_inStream.ReadSingle();
                    int second = (int)_inStream.ReadSingle();


                    // The DateTime constructor throws ArgumentOutOfRangeException for values such
                    // as month 13; the catch below treats that as another reason to fall back.
                    DateTime date = new DateTime(year, month, day, hour, minute, second);
                    if (date < new DateTime(1900, 1, 1, 0, 0, 0) || date > new DateTime(2500, 1, 1, 0, 0, 0))
                    {
                        shouldCalculateDate = false;
                    }

                }
            }
            catch (System.ArgumentOutOfRangeException)
            {
                shouldCalculateDate = false;
            }
            if (!shouldCalculateDate)
            {
                DateTime lastWrite = File.GetLastWriteTime(FilePath + @"\" + FileName);
                // The duration is SampleCount * SampleInterval, truncated to whole seconds: 3600
                // samples at 0.5 s subtract 1800 s from the last write time.
                TimeSpan span = TimeSpan.FromSeconds((long)(SampleCount * SampleInterval));
                calcDate = lastWrite - span;
            }
            return calcDate;
        }

        /// <summary>
        /// Returns the fixed 240-character remark field as read, padding included, or an empty
        /// string when the read throws ArgumentException.
        /// </summary>
        private string PreProcessRemarks()
        {
            _mmvs.Seek(StartOfRemarks(), SeekOrigin.Begin);
            string buffer;
            try
            {
                buffer = new string(_inStream.ReadChars(240));
            }
            catch (ArgumentException)
            {
                buffer = string.Empty;
            }
            return buffer;
        }

        private string PreProcessExtendedRemarks()
        {
            string buffer = string.Empty;

            // The size of the extended remarks is stored at StartOfExtendedRemarks, before their text
            _mmvs.Seek(StartOfExtendedRemarks(), SeekOrigin.Begin);
            try
            {
                int remarkSize = _inStream.ReadInt32();
                // The stored size is used only when positive and within the bytes left in the
                // view; otherwise the result stays empty.
                if (remarkSize > 0 && remarkSize <= _mmvs.Length - _mmvs.Position)
                {
                    buffer = new string(_inStream.ReadChars(remarkSize));
                }
            }
            catch (ArgumentException)
            {
                buffer = string.Empty;
            }
            return buffer;
        }

        /// <summary>
        /// Extended remarks are appended to Remarks, just as ReadFooter appends the stored
        /// extension. Each header channel gets a placeholder named Channel_0, Channel_1 and so on.
        /// </summary>
        private void ReadPreProcessedData(ExpeMetaData preProcData)
        {
            if (preProcData.Year.HasValue)
            {
                Date = new DateTime((int)preProcData.Year,
                                        (int)preProcData.Month,
                                        (int)preProcData.Day,
                                        (int)preProcData.Hour,
                                        (int)preProcData.Minute,
                                        (int)preProcData.Second);
            }
            if (preProcData.Remarks != null)
            {
                Remarks = preProcData.Remarks;
            }

            if (preProcData.ExtendedRemarks != null)
            {
                Remarks += preProcData.ExtendedRemarks;
            }
            if (preProcData.HeaderChannelCount.HasValue)
            {
                // Indexing by i assumes Channels was empty; the instance FromFile creates starts
                // with an empty list, so placeholder i lands at index i.
                for (int i = 0; i < preProcData.HeaderChannelCount; i++)
                {
                    Channels.Add(new Channel());
                    Channels[i].Name = string.Format("Channel_{0}", i);
                    Channels[i].Units = "";
                    Channels[i].Instrument = string.Empty;
                    Channels[i].Extra = new byte[196];
                }
            }
        }
        #endregion

        #region Reader Functions


        #region ExD Functions
        /// <summary>
        /// Builds the companion path by swapping the extension, so run.dat becomes run.exd in the
        /// same folder, and stores it in _exdFile. ReadExdFile relies on this having been called
        /// first.
        /// </summary>
        private bool HasExdFile()
        {
            // replace extension with EXD
            _exdFile = Path.ChangeExtension(Path.Combine(FilePath, FileName), "exd");
            return File.Exists(_exdFile);
        }
        private void ReadExdFile()
        {
            using (BinaryReader exdFileStream = new BinaryReader(new FileStream(_exdFile, FileMode.Open)))
            {
                // For a truncated file StartOfAncillary is 0, so this seeks ChannelCount*40 bytes
                // in, past the ancillary block, to the date block where ReadFooter expects to
                // start.
                exdFileStream.BaseStream.Seek(StartOfDate() - StartOfAncillary(), SeekOrigin.Begin);
                ReadFooter(exdFileStream);
                // This adds the recording duration, SampleCount * SampleInterval seconds.
                Date = Date.AddSeconds((double)SampleCount * SampleInterval);
            }
        }
        #endregion
        /// <summary>
        /// Returns the header count, or the size-derived count for truncated files, plus any
        /// IncrementSample calls since.
        /// </summary>
        public virtual uint ReadSampleCount()
        {
            return SampleCount;
        }

        /// <summary>
        /// Pending writes from WriteSample take precedence, so reads before Save already reflect
        /// them; other samples come from the mapped file, which must be open.
        /// </summary>
        public float ReadSample(int channel, long sample)
        {
            if (SampleWasModified(channel, sample))
            {
                return ReadModifiedSample(channel, sample);
            }
            else
            {
                return ReadUnmodifiedSample(channel, sample);
            }
        }

        private bool SampleWasModified(int channel, long sample)
        {
            // Checks the channel first, so a channel with no writes does not throw
            // KeyNotFoundException.
            return _modifiedSamples.ContainsKey(channel) && _modifiedSamples[channel].ContainsKey(sample);
        }
        private float ReadModifiedSample(int channel, long sample)
        {
            return _modifiedSamples[channel][sample];
        }

        private float ReadUnmodifiedSample(int channel, long sample)
        {
            // Samples are stored sample-major: with 3 channels, channel 1 of sample 2 sits at 20 +
            // 2*3*4 + 1*4 = 48.
            _mmvs.Seek(StartOfSample(channel, sample), SeekOrigin.Begin);
            return _inStream.ReadSingle();
        }
        #endregion

        #region Writing Functions
        /// <summary>
        /// Targets index SampleCount, one past the last sample. Write every channel's value first,
        /// then call IncrementSample so the count covers the new slot: with 10 samples, writes go
        /// to sample 10 and IncrementSample raises the count to 11.
        /// </summary>
        public void WriteSample(int channel, double value)
        {
            WriteSample(channel, SampleCount, value);
        }

        public void WriteSample(int channel, long sample, double value)
        {
            // When we can directly modify the memory mapped stream, this function will write directly to the stream,
            // but for now we have to defer write until we actually Save()
            if (!_modifiedSamples.ContainsKey(channel))
            {
                _modifiedSamples.Add(channel, new Dictionary<long, float>());
            }
            // A sample written again since the last save replaces the pending value.
            _modifiedSamples[channel][sample] = (float)value;
        }

        /// <summary>
        /// Increments the sample count and marks the file as having new samples.
        /// </summary>
        public void IncrementSample()
        {
            // Setting _hasNewSamples makes the next Save rebuild the whole file, because in-place
            // saving writes only inside the existing mapping.
            _sampleCount++;
            _hasNewSamples = true;
        }

        /// <summary>
        /// Saves to the current location, in place unless samples were appended.
        /// </summary>
        public void Save()
        {
            Save(FilePath + Path.DirectorySeparatorChar + FileName);
        }

        /// <summary>
        /// Two routes: in place, writing only the pending samples into the mapping and then
        /// stamping the write time, or a full rewrite of header, data and footer.
        /// </summary>
        public void Save(string filename)
        {
            if (IsUpdatingSameFile(filename))
            {
                WriteModifiedSamplesToFile();
                CleanupOutputFile();
                MarkStatusAsClean();
            }
            else
            {
                SaveNewFile(filename);
            }
        }

        /// <summary>
        /// An in-place update needs an exact string match with the current path and no appended
        /// samples; an equivalent path spelled differently takes the full-rewrite route.
        /// </summary>
        private bool IsUpdatingSameFile(string filename)
        {
            if (FilePath + Path.DirectorySeparatorChar + FileName != filename)
                return false;
            else if (_hasNewSamples)
                return false;
            else
                return true;
        }
        /// <summary>
        /// SetFileName runs first so the footer records the new name and path, while the mapping
        /// still points at the old file, which GenerateData reads samples through. The output goes
        /// to a temporary file beside the target, and the target is replaced and mapped only after
        /// the old mapping is released.
        /// </summary>
        private void SaveNewFile(string newFileName)
        {
            SetFileName(newFileName);
            // Path.ChangeExtension on the target gives the temporary name, so out.dat is first
            // written as out.expp.
            BinaryWriter newFileStream = new BinaryWriter(File.OpenWrite(Path.ChangeExtension(newFileName, ".expp")));

            // The header carries the current SampleCount, so appended samples are included and the
            // file is not marked truncated.
            newFileStream.Write(GenerateHeader(SampleCount));
            newFileStream.Write(GenerateData());
            newFileStream.Write(GenerateFooter());

            newFileStream.Close();

            // The mapping must be released before the target is deleted or replaced, because the
            // target may be the mapped file itself, for example when saving to the same path after
            // IncrementSample.
            ReleaseStreams();
            // File.Move fails if the target exists, so an existing target is removed first.
            if (File.Exists(newFileName)) File.Delete(newFileName);
            File.Move(Path.ChangeExtension(newFileName, ".expp"), newFileName);
            OpenStreams();
        }

        /// <summary>
        /// FilePath holds the absolute directory, so later joins with the separator form a full
        /// path.
        /// </summary>
        private void SetFileName(string newFileName)
        {
            FileName = Path.GetFileName(newFileName);
            FilePath = Path.GetDirectoryName(Path.GetFullPath(newFileName));

        }

        /// <summary>
        /// Generates a byte array representing the file header.
        /// </summary>
        /// <returns>A byte array representing the format 1.04 file header.</returns>
        private byte[] GenerateHeader(long sampleCount = -1)
        {
            // Fixed 20-byte header. The magic 1003 is written whatever the ID field holds, and the
            // default count of -1 would mark the file as truncated when read.
            byte[] header = new byte[20];

            BitConverter.GetBytes(1003.0f).CopyTo(header, 0);
            BitConverter.GetBytes(Version).CopyTo(header, 4);
            BitConverter.GetBytes((float)ChannelCount).CopyTo(header, 8);
            BitConverter.GetBytes((float)sampleCount).CopyTo(header, 12);
            BitConverter.GetBytes(SampleInterval).CopyTo(header, 16);

            return header;
        }

        /// <summary>
        /// Generates ExpeData file data
        /// </summary>
        /// <returns>A byte array representing the file data.</returns>
        private byte[] GenerateData()
        {
            // Output order matches StartOfSample, with every channel's 4-byte value for each
            // sample in turn; 2 channels and 3 samples give 24 bytes.
            List<byte> data = new List<byte>();
            for (long i = 0; i < SampleCount; i++)
            {
                data.AddRange(GenerateSampleData(i));
            }
            return data.ToArray();
        }

        /// <summary>
        /// Generates a byte array representing the data for one sample, one data point from each channel
        /// </summary>
        /// <returns>A byte[] representing one sample from each channel</returns>
        private byte[] GenerateSampleData(long sample)
        {
            List<byte> data = new List<byte>();
            int channelIndex = 0;
            foreach (Channel c in Channels)
            {
                // The index follows the channel's position, so channels with duplicate names each
                // read their own data.
                data.AddRange(BitConverter.GetBytes(ReadSample(channelIndex++, sample)));
            }
            return data.ToArray();
        }

        /// <summary>
        /// Builds the footer in one buffer whose offsets are the StartOf* positions minus
        /// StartOfAncillary, so they are relative to the footer start. CalculateFooterLength must
        /// agree with those positions, or a copy runs past the end of the buffer.
        /// </summary>
        private byte[] GenerateFooter()
        {
            byte[] footer = new byte[CalculateFooterLength()];
            long ancOffset = StartOfAncillary();

            // Start with the remaining ancillary data (Never Handled)
            Array.Copy(new byte[40 * ChannelCount], 0, footer, 0, 40 * ChannelCount);

            // Date
            BitConverter.GetBytes((float)Date.Day).CopyTo(footer, StartOfDate() - ancOffset);
            BitConverter.GetBytes((float)Date.Month).CopyTo(footer, StartOfDate() + 4 - ancOffset);
            BitConverter.GetBytes((float)Date.Year).CopyTo(footer, StartOfDate() + 8 - ancOffset);
            BitConverter.GetBytes((float)Date.Hour).CopyTo(footer, StartOfDate() + 12 - ancOffset);
            BitConverter.GetBytes((float)Date.Minute).CopyTo(footer, StartOfDate() + 16 - ancOffset);
            BitConverter.GetBytes((float)Date.Second).CopyTo(footer, StartOfDate() + 20 - ancOffset);

            // Remarks
            string remarksToSave = Remarks;
            string extendedRemarksToSave = string.Empty;
            // Remarks fill exactly 240 characters: shorter ones are space padded, and longer ones
            // keep the first 240 and move the rest to the extended remarks, so 300 characters
            // leave 60 extra.
            if (remarksToSave.Length < 240)
            {
                remarksToSave = Remarks.PadRight(240);
            }
            else if (remarksToSave.Length > 240)
            {
                remarksToSave = Remarks.Substring(0, 240);
                extendedRemarksToSave = Remarks.Substring(240);
            }
            // Encoding.ASCII gives one byte per character, so the 240-character string yields
            // exactly the 240 bytes copied.
            Array.Copy(Encoding.ASCII.GetBytes(remarksToSave), 0, footer, StartOfRemarks() - ancOffset, 240);

            // Markers
            Array.Copy(BitConverter.GetBytes((uint)MarkerCount), 0, footer, StartOfRemarks() + 240 - ancOffset, 4);

            // Markers are written in list order; a marker with a non-blank note gets key+128 so
            // that ReadFooter fetches its note.
            for (int i = 0; i < MarkerCount; i++)
            {
                if (!string.IsNullOrWhiteSpace(Markers[i].Note))
                {
                    // Key 2 and Sample 250 give (2+128)*1e6+250 = 130000250, which ReadFooter
                    // decodes back to key 2 with a note.
                    uint markerInfo = (uint)((Markers[i].Key + 128) * 1e6) + Markers[i].Sample;

                    BitConverter.GetBytes(markerInfo).CopyTo(footer, StartOfMarker(i) - ancOffset);
                    string noteToSave = Markers[i].Note;
                    // Notes are fixed at 256 characters, padded with spaces or cut.
                    if (noteToSave.Length < 256)
                    {
                        noteToSave = Markers[i].Note.PadRight(256);
                    }
                    else if (noteToSave.Length > 256)
                    {
                        noteToSave = Markers[i].Note.Substring(0, 256);
                    }
                    byte[] markerNote = Encoding.ASCII.GetBytes(noteToSave.ToCharArray());
                    // The note goes to slot Key-1, so its position follows the marker's Key, not
                    // its list index; the slot lies inside the notes block only for keys 1 to
                    // NoteCount.
                    long noteOffset = StartOfMarkerNote(Markers[i].Key - 1);
                    Array.Copy(markerNote, 0, footer, noteOffset - ancOffset, 256);
                }
                else
                {
                    // No note - just write the key and sample
                    uint markerInfo = (uint)(Markers[i].Key * 1e6) + Markers[i].Sample;

                    // Key 5 and Sample 40 give 5000040; Sample must stay below one million or it
                    // spills into the key digits.
                    BitConverter.GetBytes(markerInfo).CopyTo(footer, StartOfMarker(i) - ancOffset);
                }
            }

            // How many notes follow your mark, pilgrim
            BitConverter.GetBytes((uint)NoteCount).CopyTo(footer, StartOfNoteCount() - ancOffset);

            // Channel data - 4 bytes for number of channels, followed by an array of 268 byte channel descriptors
            BitConverter.GetBytes((uint)ChannelCount).CopyTo(footer, StartOfChannelDetails(0) - 4 - ancOffset);
            for (int i = 0; i < ChannelCount; i++)
            {
                // Each descriptor is copied into its 268-byte slot, the size ReadFooter consumes
                // per channel.
                Channels[i].ToByteArray().CopyTo(footer, StartOfChannelDetails(i) - ancOffset);
            }

            // The 50 user variables follow the channel descriptors, then the variable list's
            // length and text.
            if (UserVars != null)
                for (int i = 0; i < UserVars.Length; i++)
                    BitConverter.GetBytes(UserVars[i]).CopyTo(footer, StartOfChannelDetails(ChannelCount) + 4 * i - ancOffset);
            // VariableList must supply VariableLength ASCII bytes, since that length both sizes
            // the buffer and positions the name fields.
            BitConverter.GetBytes(VariableLength).CopyTo(footer, StartOfVariableLength() - ancOffset);
            if (VariableLength > 0)
                Array.Copy(Encoding.ASCII.GetBytes(VariableList), 0, footer, StartOfVariableLength() + 4 - ancOffset, VariableLength);

            // Name and path are forced to 64 and 128 characters to fill their fixed fields.
            string filename = FileName;
            string filepath = FilePath;
            if (FileName.Length < 64) filename = FileName.PadRight(64);
            if (FileName.Length > 64) filename = FileName.Substring(0, 64);
            if (FilePath.Length < 128) filepath = FilePath.PadRight(128);
            if (FilePath.Length > 128) filepath = FilePath.Substring(0, 128);

            // Writes 8 bytes starting 4 bytes before the name field. On a little-endian machine
            // the upper 4 zero bytes fall on the start of the name field and are overwritten by
            // the copy below, so this write must come first.
            BitConverter.GetBytes((long)192).CopyTo(footer, StartOfFileName() - ancOffset - 4);
            Array.Copy(Encoding.ASCII.GetBytes(filename + filepath), 0, footer, StartOfFileName() - ancOffset, 192);
            // We write the length of the extended remark first so that we can read it from the file back into remarks
            if (!String.IsNullOrEmpty(extendedRemarksToSave))
            {
                // Same pattern: the 8-byte length is partly overwritten by the text copied 4 bytes
                // later, leaving the 4-byte length that ReadFooter and PreProcessExtendedRemarks
                // read. The name length that follows works the same way.
                BitConverter.GetBytes((long)extendedRemarksToSave.Length).CopyTo(footer, StartOfExtendedRemarks() - ancOffset);
                Array.Copy(Encoding.ASCII.GetBytes(extendedRemarksToSave.ToCharArray()), 0, footer,
                    StartOfExtendedRemarks() + 4 - ancOffset,
                    extendedRemarksToSave.Length);
                BitConverter.GetBytes((long)FileName.Length).CopyTo(footer, StartOfExtendedRemarks() + 4 + extendedRemarksToSave.Length - ancOffset);
                Array.Copy(Encoding.ASCII.GetBytes(FileName.ToCharArray()), 0, footer, StartOfExtendedRemarks() + 8 + extendedRemarksToSave.Length - ancOffset, FileName.Length);
            }
            else
            {
                // With no extended text the stored length is 0, and the original name follows
                // straight after it.
                BitConverter.GetBytes(0L).CopyTo(footer, StartOfExtendedRemarks() - ancOffset);
                BitConverter.GetBytes((long)FileName.Length).CopyTo(footer, StartOfExtendedRemarks() + 4 - ancOffset);
                Array.Copy(Encoding.ASCII.GetBytes(FileName.ToCharArray()), 0, footer, StartOfExtendedRemarks() + 8 - ancOffset, FileName.Length);
            }

            return footer;
        }

        /// <summary>
        /// Sums the footer's parts in layout order. The 268 covers date 24, remarks 240 and marker
        /// count 4, and the 196 covers the 4-byte length plus the 64- and 128-character name and
        /// path. Two channels, one marker, no notes, an empty variable list, a 100-character remark
        /// and an 8-character name give 1312 bytes.
        /// </summary>
        private int CalculateFooterLength()
        {
            int length = 268;
            length += 40 * ChannelCount;
            // markers
            length += 4 * MarkerCount;
            // writeStr
            length += 4 + (256 * NoteCount);
            // chanInf
            length += 4 + (268 * ChannelCount);
            // ~UserVars
            length += (50 * 4);
            length += 4 + VariableLength;
            // file name and path
            length += 196;
            // Remarks Length
            length += 4;
            if (Remarks.Length > 240)
                length += Remarks.Length - 240;
            // remarkLen
            length += 4;
            // ~name
            length += FileName.Length;

            return length;
        }

        /// <summary>
        /// Writes each pending value at its sample position in the mapping, then empties the
        /// pending set so that later reads come from the file.
        /// </summary>
        private void WriteModifiedSamplesToFile()
        {
            foreach (int c in _modifiedSamples.Keys)
            {
                foreach (long s in _modifiedSamples[c].Keys)
                {
                    WriteSampleToFile(c, s, _modifiedSamples[c][s]);
                }
            }
            _modifiedSamples.Clear();
        }

        private void WriteSampleToFile(int channel, long sample, float value)
        {
            SeekToSample(channel, sample);
            _outStream.Write(value);
        }

        private void SeekToSample(int channel, long sample)
        {
            _mmvs.Seek(StartOfSample(channel, sample), SeekOrigin.Begin);
        }

        /// <summary>
        /// The streams are closed before the write time is stamped and reopened afterwards, so
        /// ReadSample and later saves keep working.
        /// </summary>
        private void CleanupOutputFile()
        {
            ReleaseStreams();
            SetModifiedDateTime();
            OpenStreams();
        }

        /// <summary>
        /// Only the appended-samples flag is reset here; WriteModifiedSamplesToFile clears the
        /// pending sample writes.
        /// </summary>
        private void MarkStatusAsClean()
        {
            _hasNewSamples = false;
        }

        private void SetModifiedDateTime()
        {
            File.SetLastWriteTime(Path.Combine(FilePath, FileName), System.DateTime.Now);
        }

        public void WriteChannel(string name, string instrument, string units)
        {
            WriteChannel(new Channel { Name = name, Instrument = instrument, Units = units });
        }
        /// <summary>
        /// The channel list can only grow before a load starts, since ChannelCount feeds every
        /// sample and footer offset.
        /// </summary>
        public void WriteChannel(Channel newChannel)
        {
            if (_isLoaded)
            {
                throw new ExpeDataException("Cannot modify channel list after ExpeDataWriter has been initialized.");
            }

            Channels.Add(newChannel);
        }

        #endregion

        #region Markers
        /// <summary>
        /// Gets all markers as list of Marker
        /// </summary>
        /// <returns>List of Marker</returns>
        public virtual List<Marker> ReadMarkers()
        {
            // Returns the live list, so changes the caller makes appear in the next rewritten
            // footer.
            return Markers;
        }
        #endregion

        /// <summary>
        /// Releases the mapping and both streams; pending sample writes that were not saved are not
        /// written.
        /// </summary>
        public override void Dispose()
        {
            ReleaseStreams();
        }
    }
}
