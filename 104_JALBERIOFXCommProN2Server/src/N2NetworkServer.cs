/*
 * Creates one N2NetworkInterface for each installed serial network interface, and every one of
 * them shares a single driver and type builder. If any step of the enumeration throws, the whole
 * list is left empty and no exception reaches the caller. Disposing the server disposes the shared
 * driver.
 */
using System;
using System.Collections.Generic;
using int8 = System.SByte;
using uint8 = System.Byte;
using int16 = System.Int16;
using uint16 = System.UInt16;
using int32 = System.Int32;
using uint32 = System.UInt32;
using int64 = System.Int64;
using uint64 = System.UInt64;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.Common.Types;
using JALBERIO.CommPro.Connection;
using JALBERIO.FXCommProN2.Server.LocalSCI;


namespace JALBERIO.FXCommProN2.Server
{
    public class N2NetworkServer : IN2NetworkServer
    {

        IN2NetworkDriver _n2NetworkDriver;
        List<IN2NetworkInterface> networkInterfaces;

        public N2NetworkServer()
        {
            networkInterfaces = new List<IN2NetworkInterface>();

            ITypeBuilder tb = TypeBuilder.CreateInstance();

            _n2NetworkDriver = new N2NetworkDriver();
            try
            {
                List<ISerialNetworkInterface> installedInterfaces = NetworkInterfaceManager.GetInstalledSerialNetworkInterface();
                for (byte i = 0; i < installedInterfaces.Count; i++)
                {
                    networkInterfaces.Add(new N2NetworkInterface(_n2NetworkDriver, 
                        tb,
                        installedInterfaces[i]));
                }
            }
            catch (Exception)
            {
                // One failing port, such as a COM name missing from the system port names,
                // discards the interfaces already built.
                networkInterfaces.Clear();
            }
        }

        public N2NetworkServer(string FileOutput, string snvtsFilePath)
        {
            networkInterfaces = new List<IN2NetworkInterface>();

            ITypeBuilder tb = TypeBuilder.CreateInstance();

            // The driver is built with FileOutput; otherwise the setup matches the parameterless
            // constructor.
            _n2NetworkDriver = new N2NetworkDriver(FileOutput);
            try
            {
                JALBERIO.CommPro.Connection.SCI_RegistryExplorer exp = new JALBERIO.CommPro.Connection.SCI_RegistryExplorer();
                List<ISerialNetworkInterface> installedInterfaces = NetworkInterfaceManager.GetInstalledSerialNetworkInterface();
                for (byte i = 0; i < installedInterfaces.Count; i++)
                {
                    networkInterfaces.Add(new N2NetworkInterface(_n2NetworkDriver,
                        tb,
                        installedInterfaces[i]));
                }
            }
            catch (Exception)
            {
                networkInterfaces.Clear();
            }

        }

        public List<IN2NetworkInterface> NetworkInterfaces
        {
            get { return networkInterfaces; }
        }

        public void Dispose()
        {
            Dispose(true);
        }
        /// <summary>
        /// Only the shared driver is disposed; the interfaces are not closed here, and their
        /// handles belong to that driver.
        /// </summary>
        protected virtual void Dispose(bool bDisposing)
        {
            if (bDisposing)
            {
                ((IDisposable)_n2NetworkDriver).Dispose();
            }
        }
    }

}
