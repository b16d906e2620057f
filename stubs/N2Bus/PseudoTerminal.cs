// Stand-in for the N2 bus cable: a pseudo-terminal pair whose far end the N2 device model answers.
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace N2Bus
{
    /// <summary>
    /// A pseudo-terminal: the program opens the slave through System.IO.Ports.SerialPort under a
    /// name beside the serial ports (/dev/ttyUSBN2), the bus stand-in reads and writes the master.
    /// </summary>
    internal class PseudoTerminal : IDisposable
    {
        private const int O_RDWR = 2;
        private const int O_NOCTTY = 0x100;

        [DllImport("libc", SetLastError = true)] private static extern int posix_openpt(int flags);
        [DllImport("libc", SetLastError = true)] private static extern int grantpt(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int unlockpt(int fd);
        [DllImport("libc")] private static extern IntPtr ptsname(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int read(int fd, byte[] buffer, IntPtr count);
        [DllImport("libc", SetLastError = true)] private static extern int write(int fd, byte[] buffer, IntPtr count);
        [DllImport("libc", SetLastError = true)] private static extern int close(int fd);
        [DllImport("libc", SetLastError = true)] private static extern int poll(ref PollFd fd, uint nfds, int timeout);
        [DllImport("libc", SetLastError = true)] private static extern int open(string path, int flags);
        [DllImport("libc", SetLastError = true)] private static extern int tcflush(int fd, int queue);
        private const int O_NONBLOCK = 0x800;
        private const int TCIFLUSH = 0;

        [StructLayout(LayoutKind.Sequential)]
        private struct PollFd
        {
            public int fd;
            public short events;
            public short revents;
        }
        [DllImport("libc", SetLastError = true)] private static extern int symlink(string target, string linkPath);
        [DllImport("libc", SetLastError = true)] private static extern int unlink(string path);
        [DllImport("__Internal")] private static extern void mono_dllmap_insert(IntPtr image, string dll, string func, string tdll, string tfunc);

        private int _master = -1;
        private string _slaveName;
        private string _linkName;

        public PseudoTerminal(string linkName)
        {
            _master = posix_openpt(O_RDWR | O_NOCTTY);
            if (_master < 0 || grantpt(_master) != 0 || unlockpt(_master) != 0)
                throw new IOException("No pseudo-terminal: errno " + Marshal.GetLastWin32Error());
            _slaveName = Marshal.PtrToStringAnsi(ptsname(_master));
            _linkName = linkName;
            unlink(_linkName);
            if (symlink(_slaveName, _linkName) != 0)
                throw new IOException("Cannot link " + _linkName + " to " + _slaveName + ": errno " + Marshal.GetLastWin32Error());
        }

        /// <summary>
        /// A pseudo-terminal has no modem lines: Mono 6.8 fails SerialPort.Open on it (the
        /// TIOCMGET ioctl answers ENOTTY on newer kernels). In this process the two modem-line
        /// calls of Mono's serial port are answered as by a port whose lines are set.
        /// </summary>
        public static void ProvideModemLines()
        {
            if (Type.GetType("Mono.Runtime") == null)
                return;
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", "set_signal", "MonoPosixHelper", "Mono_Posix_Stdlib_BUFSIZ");
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", "get_signals", "MonoPosixHelper", "Mono_Posix_Stdlib_BUFSIZ");
        }

        public string LinkName
        {
            get { return _linkName; }
        }

        public string SlaveName
        {
            get { return _slaveName; }
        }

        /// <summary>
        /// Waits up to timeout ms for what the program writes; returns 0 when nothing came (or the
        /// program has the port closed).
        /// </summary>
        public int Read(byte[] buffer, int timeout)
        {
            PollFd pfd = new PollFd();
            pfd.fd = _master;
            pfd.events = 1; // POLLIN
            if (poll(ref pfd, 1, timeout) <= 0 || (pfd.revents & 1) == 0)
            {
                if (pfd.revents != 0)
                {
                    // POLLHUP: no program on the port. As on a serial line, what it did not read
                    // before closing the port is lost (it is not read after the next open).
                    int slave = open(_slaveName, O_RDWR | O_NOCTTY | O_NONBLOCK);
                    if (slave >= 0)
                    {
                        tcflush(slave, TCIFLUSH);
                        close(slave);
                    }
                    System.Threading.Thread.Sleep(timeout);
                }
                return 0;
            }
            int n = read(_master, buffer, (IntPtr)buffer.Length);
            return n < 0 ? 0 : n;
        }

        public void Write(byte[] data)
        {
            write(_master, data, (IntPtr)data.Length);
        }

        public void Dispose()
        {
            if (_linkName != null)
                unlink(_linkName);
            if (_master >= 0)
                close(_master);
            _master = -1;
        }
    }
}
