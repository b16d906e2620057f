using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{
        /// <summary>
        /// Open and Close return int codes, while Connect and Disconnect return bool, so each pair
        /// reports failure differently.
        /// </summary>
        public interface INetworkInterface:IDisposable
        {
            /// <summary>
            /// The name of the interface
            /// </summary>            
            string Name
            {
                get;
            }

            string UserName
            {
                get;
                set;
            }

            // control of opening
            /// <summary>
            /// Open the interface with the given baud rate
            /// </summary>
            int Open(int baudRate);

            /// <summary>
            /// If IsOpened false, do nothing
            /// </summary>
            /// <returns>Return int defined N2Exception.NO_ERROR</returns>
            int Close();

            // control of connection            
            bool ChangeRuntimeBaudRate(Int32 newBaudRate);

            /// <summary>
            /// Read-only here. Change it through ChangeRuntimeBaudRate.
            /// </summary>
            int RuntimeBaudRate
            {
                get;
            }

            bool IsDialUp
            {
                get;
            }

            /// <summary>
            /// Is the interface connected
            /// </summary>
            bool IsConnected
            {
                get;
            }

            /// <summary>
            /// Use whatever type you want as connection
            /// 
            /// it is recommended to use a value convertible to and from string
            /// For dial up, the number could be that string value
            /// It is therefore a generic type
            /// </summary>
            bool Connect(Object connectionString);
            bool Disconnect();

            /// <summary>
            /// If the interface has N2oNullModem or N2oDialUpModem, return N2 address of the unique device
            /// If not D2oNullModem or D2oDialUpModem, return null
            /// </summary>
            String LogicalAddress
            {
                get;
                set;
            }            
            
            /// <summary>
            /// Accepts any INetworkDevice, so an IN2NetworkDevice can be passed without a cast.
            /// </summary>
            bool RemoveDevice(INetworkDevice device); 
        }
}
