using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common.Database;
using Xunit;

namespace FXCommon.Tests
{
    public class ApplicationDecompilerTests
    {
        /// <summary>
        /// A standalone image: 20-byte header, 14-byte pointer table whose N2 slot (bytes 6-7, big-endian) points
        /// at byte 34, where the N2 table holds 100 + 100 + 100 entries of 4 bytes after its three counts.
        /// </summary>
        [Fact]
        public void AnN2TableOfMoreThan255EntriesIsReadWhole()
        {
            byte[] image = new byte[34 + 3 + 300 * 4];
            image[20 + 7] = 34;
            image[34] = image[35] = image[36] = 100;

            IFwDatabase db = new ApplicationDecompiler().Decompile(image, eCDBApplicationFormat.Standalone);

            Assert.Equal(3 + 300 * 4, db.GetArea(eDBArea.MainDB).GetTable(eDBTable.N2).Size);
        }
    }
}
