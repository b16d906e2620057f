/*
 * Exception that records which field of a box-flow record failed to decode; the deconverter passes
 * an empty message and wraps the original error.
 */
using System;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    public class BoxFlowDataDeconverterException : ApplicationException
    {

        #region Fields

        eN2BoxFlowTestFile _fieldError;

        #endregion

        #region Constructors

        public BoxFlowDataDeconverterException(string message, eN2BoxFlowTestFile fieldError)
            : base(message)
        {
            _fieldError = fieldError;
        }

        public BoxFlowDataDeconverterException(string message, Exception innerException, eN2BoxFlowTestFile fieldError)
            : base(message, innerException)
        {
            _fieldError = fieldError;
        }

        #endregion

        #region Properties

        /// <summary>
        /// The field whose decoding failed, so callers can report which part of the record is bad.
        /// </summary>
        public eN2BoxFlowTestFile DeconverterError
        {
            get { return _fieldError; }
        }

        #endregion

    }

}
