/*
 * Checks that a session written by the client's session manager into an XML document loads back
 * into the same devices, names and device types without the client asking the bus to identify
 * anyone again, and that a session saved with no devices loads back as none. SaveSession wraps the
 * manager's output in a Session root element. Each test opens a network, saves, closes the port,
 * then loads from the saved bytes.
 */
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using JALBERIO.FXCommProN2.Client;
using Xunit;

namespace N2.Tests
{
    public class SessionTests
    {
        // As the program saves a session file.
        private static byte[] SaveSession(N2Network net)
        {
            // The session is kept in memory; its bytes are the "file" each test loads back.
            MemoryStream file = new MemoryStream();
            XmlTextWriter writer = new XmlTextWriter(file, Encoding.UTF8);
            writer.WriteStartDocument();
            writer.WriteStartElement("Session");
            // Save writes its elements inside the open Session element, so the start and end calls
            // around it must stay paired.
            net.Client.SessionManager.Save(writer);
            writer.WriteEndElement();
            writer.WriteEndDocument();
            // The writer buffers its output, so without this flush ToArray could miss the end of
            // the document.
            writer.Flush();
            return file.ToArray();
        }

        [Fact]
        public void SessionSavedLoadsBackTheDevicesWithoutScanning()
        {
            using (N2Network net = new N2Network())
            {
                net.Open();
                net.Client.AddDevice(1, 3, net.Port);
                Assert.True(net.WaitFor(() => net.Added.Count == 3, 20));
                // The device is renamed before saving, so a name that comes back after loading
                // must have come from the file.
                net.Added.First(d => d.N2Address == "1").Name = "AHU 1";

                byte[] file = SaveSession(net);
                net.Client.StopDevicesPolling();
                net.Client.Close(net.Port, ConnectionType.N2Connection);

                // Counts the requests the bus has seen so far, so the last assert only looks at
                // requests made after the load.
                int requests = net.Model.Requests.Count;
                int loaded = 0;
                // Counting the event separately makes the wait prove that the load reported its
                // devices, not just that three devices exist.
                net.Client.SessionManager.LoadDevices += (s, e) => loaded++;
                net.Client.SessionManager.Load(new MemoryStream(file));
                Assert.True(net.WaitFor(() => net.Client.Devices.Count == 3 && loaded > 0, 20));
                Assert.Equal(new[] { "1", "2", "3" }, net.Client.Devices.Select(d => d.N2Address).OrderBy(a => a).ToArray());
                Assert.Equal("AHU 1", net.Client.Devices.First(d => d.N2Address == "1").Name);
                Assert.Equal("0x0A01", ((IFxDevice)net.Client.Devices.First(d => d.N2Address == "2")).FamilyID);
                Assert.IsAssignableFrom<I3rdPartyDevice>(net.Client.Devices.First(d => d.N2Address == "3"));
                // The devices come from the file: nobody is asked to identify itself again.
                Assert.DoesNotContain(net.Requests().Skip(requests), r => r.Length == 7 && r[3] == 'F');
            }
        }

        [Fact]
        public void SessionSavedWithoutDevicesLoadsBackWithNoDevice()
        {
            using (N2Network net = new N2Network())
            {
                net.Open();
                byte[] file = SaveSession(net);
                net.Client.Close(net.Port, ConnectionType.N2Connection);

                // Starting at -1 makes the assert fail if the event is never raised, and tells it
                // apart from an event raised with an empty list.
                int loaded = -1;
                net.Client.SessionManager.LoadDevices += (s, e) => loaded = e.Devices.Count;
                net.Client.SessionManager.Load(new MemoryStream(file));
                // Checked right after Load with no wait, so the event for an empty session must
                // already have been raised by then.
                Assert.Equal(0, loaded);
                Assert.Empty(net.Client.Devices);
            }
        }
    }
}
