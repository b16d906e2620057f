using System;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.P2P.Compiler;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
   /// <summary>
   /// Model for the P2P Diagnostic Properties
   /// </summary>
   [Serializable]
   internal class DiagnosticInfo : IDiagnosticInfo
   {
        #region Attributes
        private eCurrentState _currentstate;
        private eCurrentSubState _currentSubState;
        private DateTime _lastFailureTime;
        private string _errorType;
        private string _errorClass;
        private string _errorCode;
        private int _numberOfFailures;



        #endregion

        #region Structors
        public DiagnosticInfo(DiagnosticEntry entry)
        {
           _currentstate = (eCurrentState)entry.CurrentState;
           _currentSubState = (eCurrentSubState)entry.CurrentSubState;
           // A zero time stays at DateTime's default value.
           _lastFailureTime = _ParseLastFailureTime(entry.LastFailureTime);
           _ParseErrorType(entry);
           _numberOfFailures = entry.NumberOfFailures;
        }
        #endregion


        #region private methods
        private DateTime _ParseLastFailureTime(int lastFailureTime)
        {
           DateTime dt;
           dt = new DateTime();
           if (lastFailureTime != 0)
           {
              // Packed layout from bit 31 down: year-2000 (6 bits), month (4), day (5), hour (5),
              // minute (6), then seconds in the low 6 bits. Example: year field 24, month 3 and
              // day 15 give 2024-03-15. Out-of-range fields make the DateTime constructor throw.
              int year = ((lastFailureTime >> 26) & 0x3F) + 2000;
              int month = ((lastFailureTime >> 22) & 0x0F);
              int day = ((lastFailureTime >> 17) & 0x1F);
              int hour = ((lastFailureTime >> 12) & 0x1F);
              int minutes = ((lastFailureTime >> 6) & 0x3F);
              int seconds = ((lastFailureTime >> 0) & 0x3F);
              dt = new DateTime(year, month, day, hour, minutes, seconds);
           }
           return (dt);
        }

        private void _ParseErrorType(DiagnosticEntry entry)
        {
           // High nibble is the error type, low nibble the error class. Example: 0x23 gives type 2
           // and class 3.
           eErrorType errorType = (eErrorType)((entry.LastErrorInfo >> 4) & 0x0F);
           eErrorClass errorClass = (eErrorClass)(entry.LastErrorInfo & 0x0F);
           eErrorCode errorCode = (eErrorCode)entry.LastErrorCode;

           switch (errorType)
           {
              // No class or code is shown when there is no error or no answer; a wrong answer
              // shows only the code.
              case eErrorType.NO_ERROR:
              case eErrorType.NO_ANSWER:
                 _errorClass = String.Empty;
                 _errorCode = String.Empty;
                 break;
              case eErrorType.ERROR:
                 _errorClass = errorClass.ToString();
                 _errorCode = errorCode.ToString();
                 break;
              case eErrorType.REJECT:
                 _errorClass = errorClass.ToString();
                 _errorCode = errorCode.ToString();
                 break;
              case eErrorType.ABORT:
                 _errorClass = errorClass.ToString();
                 _errorCode = errorCode.ToString();
                 break;
              case eErrorType.WRONG_ANSWER_RECEIVED:
                 _errorClass = String.Empty;
                 _errorCode = errorCode.ToString();
                 break;
              case eErrorType.INTERNAL_ERROR:
                 _errorClass = errorClass.ToString();
                 _errorCode = errorCode.ToString();
                 break;
           }
           _errorType = errorType.ToString();
        }

        #endregion
        #region IDiagnosticInfo Methods

        /// <summary>
        /// The current state to be able to tell what is happen to a connection. 
        /// </summary>
        public String CurrentState
        {
           get { return _currentstate.ToString(); }
        }

        /// <summary>
        /// For specific states, there might be a SubState
        /// It indicates the exact Operation (or part of Procedure) when that Error (or Abort or Reject) occurred.
        /// </summary>
        public String CurrentSubState
        {
           get { return _currentSubState.ToString(); }
        }

        /// <summary>
        /// The time of the last failure. It is stored as date and time.
        /// </summary>
        public DateTime LastFailureTime
        {
           get { return _lastFailureTime; }
        }

        /// <summary>
        /// Indicates the source of the last error that occurred -- local error or remote device
        /// </summary>
        public String ErrorType
        {
           get { return _errorType; }
        }

        /// <summary>
        /// This is the Class of the Error, Reject Reason or Abort Reason for the last message.
        /// </summary>
        public String ErrorClass
        {
           get { return _errorClass; }
        }

        /// <summary>
        /// Error CodeB Detailed reason within the Error Class, Reject Reason, or Abort Reason   for the last message.
        /// </summary>
        public String ErrorCode
        {
           get { return _errorCode; }
        }

        /// <summary>
        /// Total number of times that this connection has experienced error codes or aborted or been rejected by   the server.
        /// </summary>
        public int NumberOfFailures
        {
           get { return _numberOfFailures; }
        }
      #endregion

   }
}
