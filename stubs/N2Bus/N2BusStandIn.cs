// Stand-in for an N2 bus on a serial port: serves the device model at the far end of a pseudo-terminal that the program sees as a serial port.
using System;
using System.Collections.Generic;
using System.Threading;
using Microsoft.Win32;

namespace N2Bus
{
    /// <summary>
    /// Makes a serial port (default /dev/ttyUSBN2) whose far end is the bus model: the port is
    /// listed where the program looks for serial ports (SerialPort.GetPortNames and the registry
    /// map HKLM\HARDWARE\DEVICEMAP\SERIALCOMM, with an empty modem class key) and every request
    /// frame the program writes is answered by the model.
    /// </summary>
    public class N2BusStandIn : IDisposable
    {
        public const string DEFAULT_PORT = "/dev/ttyUSBN2";
        private const string SERIALCOMM = @"HARDWARE\DEVICEMAP\SERIALCOMM";
        private const string MODEM_CLASS = @"SYSTEM\CurrentControlSet\Control\Class\{4D36E96D-E325-11CE-BFC1-08002BE10318}";
        private const string VALUE_NAME = @"\Device\N2Bus0";

        private N2BusModel _model;
        private PseudoTerminal _terminal;
        private Thread _thread;
        private volatile bool _stop;

        public N2BusStandIn(N2BusModel model) : this(model, DEFAULT_PORT)
        {
        }

        public N2BusStandIn(N2BusModel model, string portName)
        {
            _model = model;
            PseudoTerminal.ProvideModemLines();
            _terminal = new PseudoTerminal(portName);
            RegistryKey key = Registry.LocalMachine.CreateSubKey(SERIALCOMM);
            key.SetValue(VALUE_NAME, portName);
            key.Close();
            Registry.LocalMachine.CreateSubKey(MODEM_CLASS).Close();
            _thread = new Thread(_serve);
            _thread.IsBackground = true;
            _thread.Name = "N2 bus";
            _thread.Start();
        }

        public string PortName
        {
            get { return _terminal.LinkName; }
        }

        public N2BusModel Model
        {
            get { return _model; }
        }

        private void _serve()
        {
            byte[] buffer = new byte[4096];
            List<byte> frame = new List<byte>();
            while (!_stop)
            {
                int n = _terminal.Read(buffer, 100);
                for (int i = 0; i < n; i++)
                {
                    frame.Add(buffer[i]);
                    if (buffer[i] != '\r')
                        continue;
                    byte[] reply = _model.Answer(frame.ToArray());
                    frame.Clear();
                    if (reply != null)
                        _terminal.Write(reply);
                }
            }
        }

        public void Dispose()
        {
            _stop = true;
            if (_thread != null)
                _thread.Join(1000);
            _terminal.Dispose();
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey(SERIALCOMM, true);
                if (key != null)
                {
                    key.DeleteValue(VALUE_NAME, false);
                    key.Close();
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
