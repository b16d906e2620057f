using System.Collections.Generic;
using System.IO;
using System.Xml;
using JALBERIO.FXCommProBacNet.Engine;
using Xunit;

namespace BACnetEngine.Tests
{
    [Collection("Engine")]
    public class SessionTests
    {
        private readonly EngineHost _host;

        public SessionTests(EngineHost host)
        {
            _host = host;
        }

        [Fact]
        public void ASessionSavedWithoutDevicesIsReportedLoaded()
        {
            List<SerializeOperationStatus> statuses = new List<SerializeOperationStatus>();
            _host.Invoke(() =>
            {
                _host.Engine.SerializeSessionEvent += (s, e) => statuses.Add(e.SerializeOperationStatus);
                // What Save session writes before the window's layout when no controller is listed.
                XmlReader reader = XmlReader.Create(new StringReader("<Session Version=\"1\"><UI /></Session>"));
                Assert.True(_host.Engine.LoadSession(reader, null));
            });

            Assert.Equal(new[] { SerializeOperationStatus.eSuccess }, statuses.ToArray());
        }
    }
}
