using System.IO;
using System.Linq;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Applications.Data;
using Xunit;

namespace ApplicationsData.Tests
{
    [Collection("FactoryRepository")]
    public class CommProApplicationManagerTests
    {
        [Fact]
        public void TheN2AndBACnetApplicationsAreBuiltAndTheirValuesSavedBackToBytes()
        {
            ICommProApplicationManager manager = new CommProApplicationManager();

            ICommProApplicationN2 n2 = manager.BuildCommProApplicationN2(Sample.File, new ParseContext(false), null);
            // The controller database is the one the file exports: header, pointers and CP values table.
            Assert.Equal("0085002004010000000000010000000000000000" + "0000000000000000000000220000" + "083401", n2.ApplicationExport);
            Assert.Equal(eCDBApplicationFormat.Standalone, n2.CDBFormat);
            Assert.Equal("D1", n2.DeviceApplications[0].Key);

            // A value commissioned on the application is written back into the file's bytes.
            INetworkItem setpoint = n2.NetworkProfile.NetworkItems.First(i => i.Name == "nciSetpoint");
            setpoint.Value = setpoint.Type.CreateValue("23");
            byte[] saved = manager.SaveCommProApplicationN2(n2, File.ReadAllBytes(Sample.File));

            ICommProApplicationBACnet bacnet = manager.BuildCommProApplicationBACnet(saved);
            Assert.Equal("23", bacnet.NetworkProfile.NetworkItems.First(i => i.Name == "nciSetpoint").Value.Serialize());
            Assert.Equal(37, bacnet.ExportStream().Length);
            // Saving it again unchanged gives the same file.
            Assert.Equal(saved, manager.SaveCommProApplicationBACnet(bacnet, saved));
        }
    }
}
