/*
 * Carry the arguments that a point procedure gets through DoWorkEventArgs.Argument. These are the
 * target point, the timeout and retry count held by ProcedureParams, and, for value-sending
 * procedures, the value to send.
 */
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client.Procedures
{
    /// <summary>
    /// Ancien GenericPointProcedureParams
    /// </summary>
    class PointProcedureParams : ProcedureParams
    {
        protected GenericN2Point _point;
        
        /// <summary>
        /// Timeout and retries here come from the parameterless ProcedureParams constructor, which
        /// runs implicitly.
        /// </summary>
        public PointProcedureParams(GenericN2Point point)
        {
            _point = point;
        }
        
        public PointProcedureParams(GenericN2Point point, int timeout, int numberOfRetries)
            : base(timeout, numberOfRetries)
        {
            _point = point;
        }
        
        public GenericN2Point N2Point
        {
            get { return _point; }
        }
    }

    class PointWithValueProcedureParams : PointProcedureParams
    {
        protected IValue _value;

        /// <summary>
        /// This is the value-carrying variant that PointOverrideProcedure reads. The value is
        /// stored as given, null included.
        /// </summary>
        public PointWithValueProcedureParams(GenericN2Point point, IValue NewValue)
            : base(point)
        {
            _value = NewValue;
        }

        public PointWithValueProcedureParams(GenericN2Point point, int timeout, int numberOfRetries, IValue NewValue)
            : base(point, timeout, numberOfRetries)
        {
            _value = NewValue;
        }

        public IValue NewValue
        {
            get { return _value; }
        }
    }
}
