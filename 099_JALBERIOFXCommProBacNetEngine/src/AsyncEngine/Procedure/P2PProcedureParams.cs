/*
 * Carries the inputs and result of a P2P table download. DownloadP2PTableProcedure casts its
 * DoWorkEventArgs.Argument to P2PProcedureParams, reads Controller and TableStream, and writes
 * ErrorCode when a step fails. P2PDiagnosticParams adds a second byte array on top.
 */
using Engine = JALBERIO.FXCommProBacNet.Engine;
using ObjectModel = JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
   #region P2PProcedureParams
    /// <summary>
    /// This class contains all information required to execute other Procedures like Download, Upload, Connect, etc.
    /// </summary>
    internal class P2PProcedureParams:ControllerProcedureParams
    {
        #region private members
        /// <summary>
        /// The download splits this array into writes of at most 400 bytes. For example, 1000 bytes
        /// gives writes of 400, 400 and 200 bytes at offsets 0, 400 and 800.
        /// </summary>
        private byte[] _tableStream;
        /// <summary>
        /// Starts at 0, and the download reports success only if it is still 0 after the restart is
        /// sent. A reused instance must therefore be set back to 0 before another run.
        /// </summary>
        private int _errorCode;
        
        #endregion
        #region public properties

        public int ErrorCode
        {
            get
            {
                return _errorCode;
            }
            set
            {
                _errorCode = value;
            }
        }
        public byte[] TableStream
        {
            get
            {
                return _tableStream;
            }
            set
            {
                _tableStream = value;
            }
        }
        #endregion

        #region constructor
        public P2PProcedureParams(ObjectModel.IController c)
            : base(c)
        {

        }
        #endregion

    }
    #endregion

    #region P2PDiagnosticParams
    /// <summary>
    /// This class contains all information required to execute other Procedures like Download, Upload, Connect, etc.
    /// </summary>
    internal class P2PDiagnosticParams : P2PProcedureParams
    {
        #region private members
        
        private byte[] _diagnosticStream;
        #endregion
        #region public properties

      
        public byte[] DiagnosticStream
        {
            get
            {
                return _diagnosticStream;
            }
            set
            {
                _diagnosticStream = value;
            }
        }
        #endregion

        #region constructor
        public P2PDiagnosticParams(ObjectModel.IController c)
            : base(c)
        {

        }
        #endregion

    }
    #endregion
}
