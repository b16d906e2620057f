/*
 * Checks three LON types: a WritePDU's byte layout and its setter limits, the bytes an SCPT2File
 * builds, and the node state a LonNodeStatus reads from a reply.
 */
using System;
using JALBERIO.Network.LON;
using Xunit;

namespace Network.Tests
{
    public class LonPacketTests
    {
        [Fact]
        public void MemoryWritePduCarriesBigEndianAddressAndTrimmedLength()
        {
            WritePDU pdu = new WritePDU(0x1234, 8);
            pdu[0] = 0xAA;
            pdu[1] = 0xBB;
            pdu[2] = 0xCC;
            pdu.length = 3;
            pdu.mode = 2;

            // Traced: mode 2, then 0x1234 high byte first (0x12, 0x34), then length 3, then 1,
            // then only the first three of the eight data bytes.
            Assert.Equal(new byte[] { 2, 0x12, 0x34, 3, 1, 0xAA, 0xBB, 0xCC }, pdu.pduBytes);
            Assert.Equal((ushort)0x1234, pdu.address);
            // Mode 4 is refused with an ArgumentException.
            Assert.Throws<ArgumentException>(() => pdu.mode = 4);
            // A length of 9 exceeds the 8-byte buffer. Assert.Throws needs exactly Exception, not
            // a subtype.
            Assert.Throws<Exception>(() => pdu.length = 9);
        }

        [Fact]
        public void Scpt2FileStartsWithVersionAndEndsWithOneTerminator()
        {
            SCPT2File file = new SCPT2File();
            file.addString(";");
            file.addByte(5);
            file.addString(";*;*");

            byte[] expected = { (byte)'1', (byte)'.', (byte)'0', (byte)';', 5, (byte)';', (byte)'*', (byte)';', (byte)'*', 0 };
            // The data starts with "1.0" and ends with a single 0.
            Assert.Equal(expected, file.dataBytes);
            // Read a second time, it is unchanged, so reading adds no second terminator.
            Assert.Equal(expected, file.dataBytes);
        }

        [Fact]
        public void QueryStatusReplyGivesTheNodeStateAtByteEleven()
        {
            byte[] reply = new byte[12];
            // The state is read from byte 11, the last byte of a 12-byte reply.
            reply[11] = LonNodeStatus.NODE_STATE_CFG_ONLINE;
            LonNodeStatus status = new LonNodeStatus(reply);

            Assert.Equal(LonNodeState.Online, status.nodeState);
            Assert.True(status == LonNodeState.Online);
            Assert.Equal("Configured Online", status.ToString());
            // A null reply reads as Absent.
            Assert.Equal("Absent", new LonNodeStatus(null).ToString());
        }
    }
}
