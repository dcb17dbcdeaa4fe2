/*
 * Writes a small two-channel recording to a new temporary folder and reads it back through
 * ExpeDataFile, ExpeDataReader and IncompleteExpeDataReader, checking counts, channel names,
 * samples, the date and the markers. It then edits the file through ExpeDataFile, saves it and
 * opens it again to check what was kept. The second test checks DateTimeToSample against the same
 * recording. Each test makes its own folder under a new GUID, so runs never share a file.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace LibExpeData.Tests
{
    [TestClass]
    public class ExpeDataRoundTripTests
    {
        /// <summary>
        /// Ten samples of two channels, two seconds apart. Channel 0 falls by 1 from 20.9 and
        /// channel 1 rises by 0.5 from 0. Two markers sit at samples 3 and 7. Channels and the
        /// interval are set before Initialize, and each sample opens with NewSample.
        /// </summary>
        static string WriteFile(string dir)
        {
            string file = Path.Combine(dir, "roundtrip.exp");
            using (var writer = new ExpeDataWriter())
            {
                writer.SetFileInfo(file);
                writer.SampleInterval = 2f;
                writer.WriteChannel("O2", "analyzer", "%");
                // This name is longer than 24 characters, so the read-back expects only its first
                // 24, as Channel.ToByteArray cuts it.
                writer.WriteChannel("CO2_Long_Channel_Name_Over24", "analyzer", "%");
                writer.Initialize();
                for (int s = 0; s < 10; s++)
                {
                    writer.NewSample();
                    writer.WriteSample(0, 20.9f - s);
                    writer.WriteSample(1, s * 0.5f);
                }
                writer.WriteMarker(new Marker { Sample = 3, Key = 'a' });
                // A noted marker's key numbers its note slot.
                writer.WriteMarker(new Marker { Sample = 7, Key = 1, Note = "lights off" });
                writer.End(false);
            }
            return file;
        }

        [TestMethod]
        public void WrittenFile_ReadsBackThroughEveryReader()
        {
            string dir = Path.Combine(Path.GetTempPath(), "expedata-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            string file = WriteFile(dir);
            DateTime written = File.GetLastWriteTime(file);

            using (var data = ExpeDataFile.FromFile(file))
            {
                Assert.AreEqual(1003f, data.ID);
                Assert.AreEqual(10u, data.SampleCount);
                Assert.AreEqual(2f, data.SampleInterval);
                // Names come back space-padded to 24 characters, hence the Trim.
                CollectionAssert.AreEqual(new[] { "O2", "CO2_Long_Channel_Name_Ov" }, data.Channels.Select(c => c.Name.Trim()).ToArray());
                // Sample 4 of channel 0 is 20.9 - 4 = 16.9, and sample 9 of channel 1 is 9 × 0.5 =
                // 4.5.
                Assert.AreEqual(16.9f, data.ReadSample(0, 4));
                Assert.AreEqual(4.5f, data.ReadSample(1, 9));
                // The stored date must lie within 5 seconds of the file's last write time.
                Assert.IsTrue(Math.Abs((data.Date - written).TotalSeconds) < 5, "date " + data.Date);
                var markers = data.ReadMarkers();
                CollectionAssert.AreEqual(new uint[] { 3, 7 }, markers.Select(m => m.Sample).ToArray());
                Assert.AreEqual("roundtrip.exp", data.OriginalFileName);
            }
            using (var reader = ExpeDataReader.FromFile(file))
            {
                Assert.AreEqual(10u, reader.ReadSampleCount());
                // The lower-case name still finds channel 1, so the lookup ignores case.
                Assert.AreEqual(1, reader.GetChannelByName("co2_long_channel_name_ov"));
                Assert.AreEqual(20.9f, reader.ReadSample(0, 0));
                Assert.AreEqual(2, reader.ReadMarkers().Count);
                // Four samples at 2 s each put sample 4 eight seconds after sample 0.
                Assert.AreEqual(reader.SampleToDateTime(0).AddSeconds(8), reader.SampleToDateTime(4));
            }
            using (var incomplete = IncompleteExpeDataReader.FromFile(file))
            {
                Assert.AreEqual(10u, incomplete.ReadSampleCount());
                // 6 × 0.5 = 3.
                Assert.AreEqual(3f, incomplete.ReadSample(1, 6));
            }
            using (var data = ExpeDataFile.FromFile(file))
            {
                // A sample edited twice keeps the later value; an appended sample makes Save
                // rewrite the file over itself.
                data.WriteSample(0, 4, 1.5);
                data.WriteSample(0, 4, 2.5);
                // The two-argument writes fill the sample after the last one, index 10, and
                // IncrementSample counts it in, which gives the 11 samples checked after saving.
                data.WriteSample(0, 30.0);
                data.WriteSample(1, 31.0);
                data.IncrementSample();
                // User variables and their names are kept by the rewrite.
                data.UserVars[4] = 7.5f;
                data.VariableList = "K5=mass";
                data.VariableLength = 7;
                data.Save();
            }
            using (var saved = ExpeDataFile.FromFile(file))
            {
                Assert.AreEqual(11u, saved.SampleCount);
                Assert.AreEqual(2.5f, saved.ReadSample(0, 4));
                Assert.AreEqual(31f, saved.ReadSample(1, 10));
                Assert.AreEqual(7.5f, saved.UserVars[4]);
                Assert.AreEqual("K5=mass", saved.VariableList);
                // FileName is read padded, so it is trimmed before the comparison.
                Assert.AreEqual("roundtrip.exp", saved.FileName.Trim());
            }
        }

        [TestMethod]
        public void DateTimeToSample_RejectsDatesOutsideTheRecording()
        {
            string dir = Path.Combine(Path.GetTempPath(), "expedata-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            using (var reader = ExpeDataReader.FromFile(WriteFile(dir)))
            {
                // At a 2 s interval, 7 s after the start falls between samples 3 and 4 and gives
                // 3.
                Assert.AreEqual(3, reader.DateTimeToSample(reader.Date.AddSeconds(7)));
                Assert.ThrowsExactly<ExpeDataException>(() => reader.DateTimeToSample(reader.Date.AddSeconds(-1)));
                // The last sample, 9, lies at 18 s, so 21 s is past the recording.
                Assert.ThrowsExactly<ExpeDataException>(() => reader.DateTimeToSample(reader.Date.AddSeconds(21)));
                // The count overload maps times before the start to negative samples, which the chart clamps.
                Assert.AreEqual(-2, reader.DateTimeToSample(reader.Date.AddSeconds(-4), 10));
            }
        }
    }
}
