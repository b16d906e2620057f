/*
 * Builds compiler input in code, runs BACnetCompiler.Compile and checks either the hex table it
 * writes or the error it throws. Compile receives a null StringBuilder by ref and leaves the table
 * in it. The first test compares that table against a literal hex string whose shared strings are
 * appended as UTF-16 hex.
 */
using System.Collections.Generic;
using System.Text;
using JALBERIO.FX.Compilers.BACnet;
using JALBERIO.FX.Compilers.BACnet.Interfaces;
using Xunit;

namespace BACnetProfiles.Tests
{
    public class BACnetCompilerTests
    {
        /// <summary>
        /// Writes each UTF-16 code unit as four uppercase hex digits, so "FX1" gives
        /// "004600580031", the form in which the expected table ends with its strings.
        /// </summary>
        static string Utf16Hex(string s)
        {
            StringBuilder hex = new StringBuilder();
            foreach (char c in s) hex.Append(((int)c).ToString("X4"));
            return hex.ToString();
        }

        /// <summary>
        /// The table of a profile with a device and an analog value: services, objects in type
        /// order, names and string properties sharing one string area.
        /// </summary>
        [Fact]
        public void CompilesObjectsAndSharedStringsIntoOneTable()
        {
            BACnetCompilerInfo info = new BACnetCompilerInfo(0x00);
            BACnetCompilerService service = new BACnetCompilerService();
            service.Properties.Add(new BACnetCompilerPropConst(0x01, 0x01, "0", eDataType.UInt8));
            service.Properties.Add(new BACnetCompilerPropConst(0x00, 0x01, "16", eDataType.UInt8));
            info.Services.Add(service);

            BACnetCompilerObject device = new BACnetCompilerObject(0x00, 8, 0, "FX1");
            device.Properties.Add(new BACnetCompilerPropSA(10, "Temp"));
            BACnetCompilerObject av = new BACnetCompilerObject(0x00, 2, 3, "Temp");
            // The UInt16 constant 300 appears in the expected table as "012C".
            av.Properties.Add(new BACnetCompilerPropConst(13, 2, "300", eDataType.UInt16));
            av.Properties.Add(new BACnetCompilerPropSA(10, "Outdoor"));
            info.BACnetObjects.Add(device);
            info.BACnetObjects.Add(av);

            StringBuilder table = null;
            new BACnetCompiler().Compile(info, false, ref table);

            // "Temp" is both the device's string property and the analog value's name, yet the
            // string area holds it only once. The strings end the table in the order Outdoor,
            // Temp, FX1.
            string expected =
                "0003" + "00000014" + "0002" + "01000016" + "001E" + "03000034" + "001C"
                + "1000"
                + "0002"
                + "000F" + "00" + "00800003" + "08" + "000E" + "0E" + "0000" + "012C"
                + "000D" + "00" + "02000000" + "06" + "0016" + "08" + "000E"
                + Utf16Hex("Outdoor") + Utf16Hex("Temp") + Utf16Hex("FX1");
            Assert.Equal(expected, table.ToString());
        }

        [Fact]
        public void PropertiesOverlappingTheirPositionsStopTheCompile()
        {
            BACnetCompilerInfo info = new BACnetCompilerInfo(0x00);
            BACnetCompilerObject av = new BACnetCompilerObject(0x00, 2, 0, "AV");
            // A UInt32 at position 10 with size 4 covers positions 10 to 13, so the UInt8 placed
            // at 12 falls inside it.
            av.Properties.Add(new BACnetCompilerPropConst(10, 4, "1", eDataType.UInt32));
            av.Properties.Add(new BACnetCompilerPropConst(12, 1, "1", eDataType.UInt8));
            info.BACnetObjects.Add(av);

            StringBuilder table = null;
            BACnetCompilerException ex = Assert.Throws<BACnetCompilerException>(() => new BACnetCompiler().Compile(info, false, ref table));
            Assert.Equal(eBACnetCompilerError.WrongCDB_Position, ex.CompilerError);
        }
    }
}
