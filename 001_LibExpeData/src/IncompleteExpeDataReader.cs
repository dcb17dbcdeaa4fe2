using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO.MemoryMappedFiles;
using System.IO;

namespace LibExpeData
{
    /// <summary>
    /// Equivalent of <see cref="ExpeDataReader"/> to facility the reading of a file that does not have a footer.
    /// </summary>
    /// <remarks>
    /// Reads footer data from a backup file.<see cref="SampleCount"/> will be -1. Use <see cref="SetSampleCount(uint)"/> to set to an accurate count.
    /// </remarks>
    public class IncompleteExpeDataReader : ExpeDataReader
    {
        /// <summary>
        /// When set, marker lists and sample counts come live from the writer, not from the file.
        /// </summary>
        ExpeDataWriter _writer;

        /// <summary>
        /// Used in reverse of <see cref="ExpeDataWriter.LoadFromFile(string)"/>
        /// </summary>
        /// <param name="writer"></param>
        public void LoadFromWriter(ExpeDataWriter writer)
        {
            _writer = writer;

            ID = writer.ID;
            Version = writer.Version;
            // These lists are shared with the writer, not copied, so markers it adds show up here.
            Channels = writer.Channels;
            SampleInterval = writer.SampleInterval;
            Date = writer.Date;
            Remarks = writer.Remarks;
            VariableLength = writer.VariableLength;
            FileName = writer.FileName;
            FilePath = writer.FilePath;
            Markers = writer.Markers;

            string path = Path.ChangeExtension(Path.Combine(FilePath, FileName), ".exp");

            // The .exp file is read through a plain FileStream and not a memory map, so the reader
            // sees data as the writer keeps appending it.
            _fileStream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            _stream = new BinaryReader(_fileStream);
        }

        /// <summary>
        /// Used if <see cref="LoadFromWriter(ExpeDataWriter)"/> succeed. Reads marker list.
        /// </summary>
        /// <returns></returns>
        public override List<Marker> ReadMarkers()
        {
            if (_writer != null)
            {
                return _writer.Markers;
            }
            return base.ReadMarkers();
        }

        /// <summary>
        /// Used if <see cref="LoadFromWriter(ExpeDataWriter)"/> succeed.
        /// </summary>
        /// <returns></returns>
        public override uint ReadSampleCount()
        {
            if (_writer != null)
            {
                // Reports the writer's count as it runs, not the -1 stored in the header.
                return _writer.SampleCount;
            }
            return base.ReadSampleCount();
        }

        /// <summary>
        /// Reads a file that could not read completely. Will attempt to read backup file after reading .exp file.
        /// </summary>
        /// <param name="filename"></param>
        public override void LoadFromFile(string filename)
        {


            ReadHeader(filename);

            string backupName = Path.ChangeExtension(filename, ".exd");

            // A count of uint.MaxValue is the -1 placeholder cast to unsigned, meaning the footer
            // was never written. In that case the .exd backup is read instead.
            if (SampleCount != uint.MaxValue)
            {
                ReadFooter();
            }
            else if (File.Exists(backupName))
            {
                ReadBackup(backupName);
            }

        }

        /// <summary>
        /// Method to read .exp file for Incomplete
        /// </summary>
        /// <param name="filename"></param>
        protected override void ReadHeader(string filename)
        {
            // There is no memory map here, so reads are not limited to the file length at open
            // time.
            _fileStream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

            _stream = new BinaryReader(_fileStream);


            ID = _stream.ReadSingle();
            Version = _stream.ReadSingle();
            int channels = (int)_stream.ReadSingle();
            long available = _fileStream.Length;
            string footerSource = Path.ChangeExtension(filename, ".exd");
            // An unfinished .exp may hold only the header, so the channel check also accepts the
            // size of the backup file.
            if (File.Exists(footerSource)) available = Math.Max(available, new FileInfo(footerSource).Length);
            if ((long)channels * 308 > available) throw new ExpeDataException("Channel count exceeds the size of the file.");
            for (int i = 0; i < channels; i++)
            {
                Channels.Add(new Channel());
            }
            _sampleCount = unchecked((uint)(long)_stream.ReadSingle());
            SampleInterval = _stream.ReadSingle();
        }
        void ReadBackup(string filename)
        {
            FileStream _fileStreamBak = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);

            MemoryMappedFile _memBak = MemoryMappedFile.CreateFromFile(_fileStreamBak, "expeBackupMap" + Guid.NewGuid().ToString(), 0, MemoryMappedFileAccess.Read, HandleInheritability.Inheritable, false);

            BinaryReader _streamBak = new BinaryReader(_memBak.CreateViewStream(0, _fileStreamBak.Length, MemoryMappedFileAccess.Read));

            // The .exd file holds only the footer, so every absolute footer offset is shifted back
            // by the start of the footer section.
            long ancOffset = StartOfAncillary();

            // Skips the zeroed 40-bytes-per-channel block that starts the footer.
            _streamBak.ReadBytes(40 * ChannelCount);
            // Here Date starts at DateTime.MinValue as set by the constructor, so each field uses
            // the same (value - 1) offsets as ReadFooter.
            Date = Date.AddDays((int)_streamBak.ReadSingle() - 1);
            Date = Date.AddMonths((int)_streamBak.ReadSingle() - 1);
            Date = Date.AddYears((int)_streamBak.ReadSingle() - 1);
            Date = Date.AddHours((int)_streamBak.ReadSingle());
            Date = Date.AddMinutes((int)_streamBak.ReadSingle());
            Date = Date.AddSeconds((int)_streamBak.ReadSingle());
            Remarks = new string(_streamBak.ReadChars(240));

            _markerCount = (int)_streamBak.ReadUInt32();
            if ((long)_markerCount * 4 > _streamBak.BaseStream.Length) throw new ExpeDataException("Marker count exceeds the size of the file.");

            for (int i = 0; i < _markerCount; i++) Markers.Add(new Marker());


            _streamBak.BaseStream.Seek(StartOfNoteCount() - ancOffset, SeekOrigin.Begin);

            _noteCount = (int)_streamBak.ReadUInt32();

            for (int i = 0; i < MarkerCount; i++)
            {
                var marker = Markers[i];
                _streamBak.BaseStream.Seek(StartOfMarker(i) - ancOffset, SeekOrigin.Begin);
                uint mark = _streamBak.ReadUInt32();
                marker.Sample = (uint)(mark % 1000000);
                int key = (int)(mark / 1000000);
                if (key < 128)
                {
                    marker.Key = key;
                    continue;
                }
                marker.Key = key - 128;
                long notePos = StartOfMarkerNote(marker.Key - 1);
                // Note slots are found by key - 1, as in ReadFooter, and then shifted into
                // backup-file coordinates.
                _streamBak.BaseStream.Seek(notePos - ancOffset, SeekOrigin.Begin);
                char[] chars = _streamBak.ReadChars(256);
                marker.Note = new string(chars);
            }

            for (int i = 0; i < Channels.Count; i++)
            {
                _streamBak.BaseStream.Seek(StartOfChannelDetails(i) - ancOffset, SeekOrigin.Begin);
                Channels[i].Name = Encoding.ASCII.GetString(_streamBak.ReadBytes(24)).Trim();
                Channels[i].Units = Encoding.ASCII.GetString(_streamBak.ReadBytes(16)).Trim();
                Channels[i].Instrument = Encoding.ASCII.GetString(_streamBak.ReadBytes(32)).Trim();
                Channels[i].Extra = _streamBak.ReadBytes(196);
            }

            _streamBak.BaseStream.Seek(StartOfVariableLength() - ancOffset, SeekOrigin.Begin);
            VariableLength = _streamBak.ReadInt32();

            _streamBak.BaseStream.Seek(StartOfFileName() - ancOffset, SeekOrigin.Begin);
            FileName = new string(_streamBak.ReadChars(64));

            _streamBak.BaseStream.Seek(StartOfFilePath() - ancOffset, SeekOrigin.Begin);
            FilePath = new string(_streamBak.ReadChars(128));

            int extraSize = _streamBak.ReadInt32();
            // The length is capped at the bytes that remain in the backup file.
            Remarks += new string(_streamBak.ReadChars((int)Math.Min(extraSize, _streamBak.BaseStream.Length - _streamBak.BaseStream.Position)));
        }

        /// <summary>
        /// Sets <see cref="ExpeData.SampleCount"/> to a manually calculated value.
        /// </summary>
        /// <param name="count">Sample count for file</param>
        public void SetSampleCount(uint count)
        {
            // Overrides the placeholder count, so ReadSample and time conversions can use a known
            // number of samples.
            _sampleCount = count;
        }

        /// <summary>
        /// Attempts to load file into new <see cref="IncompleteExpeDataReader"/>.
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static IncompleteExpeDataReader FromFile(string filename)
        {
            IncompleteExpeDataReader result = new IncompleteExpeDataReader();
            result.LoadFromFile(filename);
            return result;
        }

        /// <summary>
        /// Attempts to load file into new <see cref="IncompleteExpeDataReader"/> then sets <see cref="ExpeData.SampleCount"/>.
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="samples">sample count to report for file.</param>
        /// <returns></returns>
        public static IncompleteExpeDataReader FromFile(string filename, uint samples)
        {
            IncompleteExpeDataReader result = new IncompleteExpeDataReader();
            result.LoadFromFile(filename);
            result.SetSampleCount(samples);
            return result;
        }

        /// <summary>
        /// Attempts to load <see cref="ExpeDataWriter"/> values.
        /// </summary>
        /// <remarks>
        /// Used currently to view read samples while still aquiring them.
        /// </remarks>
        /// <param name="writer"></param>
        /// <returns></returns>
        public static IncompleteExpeDataReader FromWriter(ExpeDataWriter writer)
        {
            IncompleteExpeDataReader result = new IncompleteExpeDataReader();
            result.LoadFromWriter(writer);
            return result;
        }
    }
}
