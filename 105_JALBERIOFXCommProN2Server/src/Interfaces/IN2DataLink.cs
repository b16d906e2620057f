using System;

namespace JALBERIO.FXCommProN2.Server.Interfaces
{	
	/// <summary>
	/// Handler for the link events of IN2DataLink.
	/// </summary>	
    public delegate void LinkEventHandler(object sender, LinkEventArgs args);

    /// <summary>
    /// Manage a physical link:
    /// if n2 serial, create a new link - concrete object of this interface - 
    /// else (if n2 over, a link has to already exist, then passed and used).
    /// </summary>
    /// <remarks>
    /// Public conenction control is open/close.
    /// Open has the effect to prepare the link to be able to exchange.
    /// Close has the effect that the link cannot be used anymore.
    /// 
    /// However it is possible to control the access to the underlying transport layer
    /// with the concepts connect and disconnect.
    /// If there has been no call to Open and no Call to connect:
    ///     Close is a NOP
    /// If open was called but not connect:
    ///     Close cause disconnect if connected
    /// If connect was called:
    ///     Close cause disconnect of the link
    /// </remarks>
    public interface IN2DataLink : IDisposable
    {
        // GENERAL control of connection
        //
        // Only call Open or connect
        void Open();
        // always call close:
        //   if open called, close the link
        //   if open not called then disconnect the link
        void Close();

        /// <summary>
        /// Connect and Disconnect return int codes, while Open and Close are void, so only this
        /// pair reports failure through the return value.
        /// </summary>
        int Connect(string connectionString);
        // invalid if the connection is closed
        int Disconnect();

        // EVENTS
        event LinkEventHandler LinkEvent;

        /// <summary>
        /// Settable, unlike IsConnected and IsOpen, which only report state.
        /// </summary>
        bool FirmwareModeOn
        {
            set;
            get;
        }
        
        // PROPERTIES      
        // To query to known if the link is still connected
        bool IsConnected
        {
            get;
        }

        bool IsOpen
        {
            get;
        }

        // VARIOUS PROPERTIES
        /// <summary>
        /// Get the speed of the remote link (x17 would be 9600x17=154.800 bits/sec)
        /// </summary>
        int BaudRate
        {
            set;
            get;
        }

        /// <summary>
        /// Get or set the read timeout
        /// </summary>
        int ReadTimeout
        {
            get;
            set;
        }

        int nRetries
        {
            get;
            set;
        }

        /// <summary>
        /// Get the number of char available to read in the Rx stream
        /// </summary>
        /// <returns>number of char available to read</returns>
        int BytesToRead
        {
            // Check before Read to learn how many received bytes are pending.
            get;
        }

        // I/O READ/WRITE          
        // READ
        int Read(byte[] buffer, int offset, int count);

        /// <param name="buffer">text to add to buffer</param>
        /// <param name="offset">begin to write</param>
        /// <param name="count">nb to write</param>
        int Write(byte[] buffer, int offset, int count);

        /// <summary>
        /// Allows to parse N2 responses to look for specific N2 Command Code
        /// </summary>
        /// <param name="request">without footprint</param>
        /// <param name="reply">without footprint</param>
        int N2RawCmd(byte[] request, out byte[] reply);

        // depending on implementation of N2DataLink, Remote may not be a serial line connection
        String RemoteLinkAddress
        {
            get;
        }

        /// <summary>
        /// Additional parameters for the NetworkInterface constructor
        /// </summary>
        Object Options
        {
            // Options is an untyped object. The implementation decides which type it expects, so
            // passing the wrong type still compiles.
            set;
            get;
        }

        /// <summary>
        /// Tells which medium this link runs on. See N2PhysicalMedium.
        /// </summary>
        N2PhysicalMedium PhysicalMedium
        {
            get;
        }        
    }
}
