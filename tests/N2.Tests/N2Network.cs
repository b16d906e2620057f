using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using JALBERIO.Common;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using N2Bus;

namespace N2.Tests
{
    /// <summary>
    /// The N2 bus stand-in (FX15 at 1, FX VMA at 2, third-party device at 3) and the client the
    /// program creates, connected on the stand-in's port as an N2 connection.
    /// </summary>
    internal class N2Network : IDisposable
    {
        public readonly N2BusStandIn Bus;
        public readonly N2Client Client;
        public readonly IN2NetworkInterface Port;
        public readonly List<IN2Device> Added = new List<IN2Device>();
        public readonly List<WorkerEventArgs> Results = new List<WorkerEventArgs>();

        public N2Network()
        {
            string bin = Path.GetDirectoryName(typeof(N2Network).Assembly.Location);
            DBConnections.CreateInstance(Path.Combine(bin, "Data"));
            Bus = new N2BusStandIn(N2BusModel.CreateDefault());
            Client = new N2Client(Path.Combine(bin, "Data", "FxDeviceCompatibility.xml"), false);
            Client.AddedDevicesEvent += (s, e) => Added.AddRange(e.Devices);
            Client.OperationResultEvent += (s, e) => Results.Add(e);
            Port = Client.GetNetworkInterfaces().Find(i => i.Name == Bus.PortName);
        }

        public N2BusModel Model
        {
            get { return Bus.Model; }
        }

        /// <summary>The requests the stand-in has answered, copied under its lock (its bus thread adds to them).</summary>
        public string[] Requests()
        {
            lock (Bus.Model)
                return Bus.Model.Requests.ToArray();
        }

        public void Open()
        {
            Client.Open(Port, ConnectionType.N2Connection, eBaudRate.BaudRate_9600);
        }

        /// <summary>
        /// Runs the program's message loop (the client's worker is driven by a Windows Forms
        /// timer) until the condition holds or the time is over.
        /// </summary>
        public bool WaitFor(Func<bool> condition, int seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!condition())
            {
                if (DateTime.Now > end)
                    return false;
                Application.DoEvents();
                Thread.Sleep(20);
            }
            return true;
        }

        public void Dispose()
        {
            try
            {
                Client.StopDevicesPolling();
                Client.Close(Port, ConnectionType.N2Connection);
            }
            catch (Exception)
            {
            }
            Bus.Dispose();
        }
    }
}
