/*
 * Tests BaseConverter's byte, hex, text, base and bit conversions, its lenient boolean,
 * decimal-separator and tolerance helpers, and the parsing of GraphicPoint text.
 */
using System.Globalization;
using System.Threading;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.Drawing;
using Xunit;

namespace Utilities.Tests
{
    public class ConverterTests
    {
        [Fact]
        public void BytesHexAndTextConvertBothWays()
        {
            // The odd trailing digit 7 is dropped, leaving two bytes.
            Assert.Equal(new byte[] { 0x0A, 0x1F }, BaseConverter.HexToByte("0A1F7"));
            Assert.Equal("0A1F", BaseConverter.ByteToHex(new byte[] { 0x0A, 0x1F }));
            // A count of 1 converts only the first byte.
            Assert.Equal("0A", BaseConverter.ByteToHex(new byte[] { 0x0A, 0x1F }, 1));
            // 300 is 0x012C; on a little-endian machine GetBytes gives 2C 01, which the swap turns
            // around.
            Assert.Equal(new byte[] { 0x01, 0x2C }, BaseConverter.SwapBytes(System.BitConverter.GetBytes((short)300)));
            Assert.Equal(300L, BaseConverter.BytesToInt64(new byte[] { 0x01, 0x2C }));
            // The text is followed by a zero byte.
            Assert.Equal(new byte[] { 0x41, 0x42, 0x00 }, "AB".StringToByte());
            Assert.Equal("AB", "4142".GetStringFromHexAscii());
            Assert.Equal("FF", BaseConverter.DecimalToBase(255, 16));
            Assert.Equal("-101", BaseConverter.DecimalToBase(-5, 2));
            // 0x1A5 taken to 8 bits keeps only the low byte, 0xA5.
            Assert.Equal(0xA5u, BaseConverter.BitsToNumber(BaseConverter.NumberToBits(0x1A5, 8)));
        }

        [Fact]
        public void FlagsAndNumbersReadFromXmlAreParsedTolerantly()
        {
            Assert.True("True".StringToBool());
            Assert.False("0".StringToBool());
            Assert.True(BaseConverter.NumericStringToBool(" 2"));
            Assert.Throws<System.FormatException>(() => BaseConverter.NumericStringToBool("yes"));

            CultureInfo saved = Thread.CurrentThread.CurrentCulture;
            try
            {
                // With fr-FR's comma separator, FixDecimal turns 0.5 into text the current culture
                // parses; under the invariant culture 0,5 reads the same way.
                Thread.CurrentThread.CurrentCulture = new CultureInfo("fr-FR");
                Assert.Equal(0.5, double.Parse("0.5".FixDecimal()));
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                Assert.Equal(0.5, double.Parse("0,5".FixDecimal()));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = saved;
            }

            // With 1 decimal and a width of 5, 1234.567 is limited to 999.9; -12.39 is cut to
            // -12.3, not rounded.
            Assert.Equal(999.9, BaseConverter.Truncate(1234.567, 1, 5));
            Assert.Equal(-12.3, BaseConverter.Truncate(-12.39, 1, 5));
            Assert.True(BaseConverter.DoubleEquals(1.0, 1.05, 0.1));
            // 1.05 is within 0.1 of 1.0, so it counts as equal and not greater.
            Assert.False(BaseConverter.DoubleGreater(1.05, 1.0, 0.1));
        }

        [Fact]
        public void GraphicPointParsesItsOwnText()
        {
            // Semicolon is the default separator; empty text gives null and three parts throw.
            GraphicPoint p = GraphicPoint.Parse("120;45");
            Assert.Equal("120,45", p.ToString(','));
            Assert.Equal(7, GraphicPoint.Parse("3,7", ',').Y);
            Assert.Null(GraphicPoint.Parse(""));
            Assert.Throws<System.FormatException>(() => GraphicPoint.Parse("1;2;3"));
        }
    }
}
