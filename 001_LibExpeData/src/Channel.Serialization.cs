/*
 * Packs a channel's name, units, instrument and extra block into one fixed 268-byte record. Each
 * string is padded with spaces or cut to its field width (24, 16 and 32), ASCII-encoded and copied
 * at offsets 0, 24 and 40. The extra block follows at offset 72.
 */
using System;
using System.Text;

namespace LibExpeData
{
    /// <summary>
    /// Channel representation for file
    /// </summary>
    public partial class Channel
    {
        /// <summary>
        /// Converts channel to a byte array
        /// </summary>
        /// <returns></returns>
        public byte[] ToByteArray()
        {
            string name = Name;
            string units = Units;
            string instrument = Instrument;

            // Padding to the exact width is required because each Array.Copy copies exactly the
            // field width. ASCII turns every char into one byte, so the encoded length equals the
            // padded length.
            if (name.Length < 24) name = Name.PadRight(24);
            if (name.Length > 24) name = Name.Substring(0, 24);

            if (units.Length < 16) units = Units.PadRight(16);
            if (units.Length > 16) units = Units.Substring(0, 16);

            if (instrument.Length < 32) instrument = Instrument.PadRight(32);
            if (instrument.Length > 32) instrument = Instrument.Substring(0, 32);

            byte[] output = new byte[24 + 16 + 32 + 196];

            Array.Copy(Encoding.ASCII.GetBytes(name), 0, output, 0, 24);
            Array.Copy(Encoding.ASCII.GetBytes(units), 0, output, 24, 16);
            Array.Copy(Encoding.ASCII.GetBytes(instrument), 0, output, 40, 32);
            // When Extra is null, bytes 72 to 267 stay zero. Otherwise Extra must hold at least
            // 196 bytes, and only the first 196 are copied.
            if (Extra != null) Array.Copy(Extra, 0, output, 72, 196);

            return output;
        }

    }
}
