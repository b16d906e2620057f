/*
 * Carries a file name and an error code for a procedure, alongside the controller that the
 * constructor hands to ControllerProcedureParams. Both properties store and return values as
 * given, with no checks.
 */
using Engine = JALBERIO.FXCommProBacNet.Engine;
using ObjectModel = JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
   #region FileProcedureParams
    /// <summary>
    /// This class contains all information required to execute other Procedures like Download, Upload, Connect, etc.
    /// </summary>
    internal class FileProcedureParams:ControllerProcedureParams
    {
        #region private members
        private string _fileName;
        /// <summary>
        /// Starts at 0 until a caller assigns another value.
        /// </summary>
        private int _errorCode;
        
        #endregion
        #region public properties

       public string FileName
        {
            get
            {
                return _fileName;
            }
            set
            {
                _fileName = value;
            }
        }

        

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

        #endregion

        #region constructor
        /// <summary>
        /// Only the controller is set here; FileName stays null until a caller assigns it.
        /// </summary>
        public FileProcedureParams(ObjectModel.IController c)
            : base(c)
        {

        }
        #endregion

    }
    #endregion
}
