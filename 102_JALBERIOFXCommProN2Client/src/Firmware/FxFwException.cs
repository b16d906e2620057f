/*
 * Declares the firmware-download exception categories and an exception that carries one of them
 * with an optional message; ExceptionType reads back the category given at construction.
 */
using System;

namespace JALBERIO.FXCommProN2.Client.Firmware
{
    #region Exception enumeration

    public enum eFxFwExceptionType 
    {
        MissingKernelFile = 0,
        MissingDispalyCalibrationFile,
        MissingDownloadSpeedFile,
        MissingBootProtected,
        ProcedureNotAvailable,
        GenericError,
    }

    #endregion

    public class FxFwException : Exception
    {
        #region Class attributes

        private eFxFwExceptionType _exType;

        #endregion

        #region Class contructors

        /// <summary>
        /// Neither of these two constructors sets _exType, so it keeps the default 0 and
        /// ExceptionType reports MissingKernelFile.
        /// </summary>
        public FxFwException() : base() { }
        public FxFwException(string message) : base(message) { }

        /// <summary>
        /// Only the category is set here; the message stays the base Exception default.
        /// </summary>
        public FxFwException(eFxFwExceptionType exType)
        {
            this._exType = exType;
        }

        public FxFwException(eFxFwExceptionType exType, string message) 
            : base(message)
        {
            this._exType = exType;
        }

        #endregion

        #region Class properties

        public eFxFwExceptionType ExceptionType
        {
            get { return this._exType; }
        }
        #endregion
    }
}
