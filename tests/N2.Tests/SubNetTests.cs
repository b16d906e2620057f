/*
 * Takes an FX master through its sub-net operations against the bus model. Opening the sub-net
 * finds the controller behind it, and adding that controller gives a gateway device tied to the
 * master. Detaching and attaching it flip the master's flag for its address, and closing the
 * sub-net ends pass-through with a SubNetClosed status. Each step waits on the model or on client
 * events, because the client answers after the call returns.
 */
using System.Collections.Generic;
using System.Linq;
using JALBERIO.FXCommProN2.Client;
using Xunit;

namespace N2.Tests
{
    public class SubNetTests
    {
        [Fact]
        public void SubNetIsOpenedItsDeviceAddedDetachedAttachedAndClosed()
        {
            using (N2Network net = new N2Network())
            {
                // The FX15 at 1 is a master (pass-through, supported operations 0x0100) with an FX
                // controller at 10 on its sub-net, behind a gateway.
                N2Bus.N2Device master = net.Model.Devices[1];
                // The record is set before Open so it is already there when the client adds the
                // device.
                master.Records[0xFFF7] = new byte[] { 0x01, 0x00 };
                net.Open();
                net.Client.AddDevice(1, net.Port);
                Assert.True(net.WaitFor(() => net.Added.Count == 1, 20));
                IFxMasterDevice fx = Assert.IsAssignableFrom<IFxMasterDevice>(net.Added[0]);

                // Only the OpenSubNet result is awaited; the device list is read only after that.
                Assert.True(net.Client.OpenSubNet(fx, false));
                Assert.True(net.WaitFor(() => net.Results.Any(r => r.ProcedureType == ProcedureType.OpenSubNet), 60));
                IPassthruDeviceInfo info = Assert.Single(fx.DeviceInfos);
                Assert.Equal(10, info.Address);
                Assert.Equal(ePassthruConnectionType.Gateway, info.ConnectionType);
                Assert.True(info.IsAttached);

                // The single pair asks for the controller at address 10 with the flag true.
                net.Client.AddSubNetDevice(fx, new List<KeyValuePair<int, bool>> { new KeyValuePair<int, bool>(10, true) }, net.Port);
                Assert.True(net.WaitFor(() => net.Added.Count == 2, 30));
                IFxGatewayDevice slave = Assert.IsAssignableFrom<IFxGatewayDevice>(net.Added[1]);
                // The new device reports its master's N2 address, and the model shows the master
                // in pass-through.
                Assert.Equal("1", slave.MasterDeviceN2Address);
                Assert.True(master.PassThrough);

                // Detaching clears bit 0x80 of the master's flags for address 10, and attaching
                // sets it again; both waits poll the model.
                Assert.True(net.Client.SubNet_DetachDevice(slave));
                Assert.True(net.WaitFor(() => (master.SubNetFlags[10] & 0x80) == 0, 20));
                Assert.True(net.Client.SubNet_AttachDevice(slave));
                Assert.True(net.WaitFor(() => (master.SubNetFlags[10] & 0x80) != 0, 20));

                List<OperationEventArgs> closing = new List<OperationEventArgs>();
                // The handler is attached before CloseSubNet so no status event of the close is
                // missed.
                fx.OperationStatusChangedEvent += (s, e) => closing.Add(e);
                Assert.True(net.Client.CloseSubNet(fx, false));
                Assert.True(net.WaitFor(() => !master.PassThrough, 30));
                Assert.True(net.WaitFor(() => closing.OfType<OperationStatusEventArgs>().Any(e => e.OperationType == ProcedureType.CloseSubNet && (eCloseSubNetResult)e.OperationStatus == eCloseSubNetResult.SubNetClosed), 20));
            }
        }
    }
}
