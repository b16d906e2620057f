/*
 * Event data that adds a progress message, a step number and a test-end flag to the operation type
 * kept by the base class.
 */
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public class ProgressMessageEventArgs : OperationEventArgs
    {
        string _message;
        int _currentStep;
        bool _testEnd;

        /// <summary>
        /// With this constructor CurrentStep stays 0 and TestEnd stays false.
        /// </summary>
        public ProgressMessageEventArgs(ProcedureType OperatinType, string message)
            : base(OperatinType)
        {
            _message = message;
        }
   
        public ProgressMessageEventArgs(ProcedureType OperatinType, string message, int currentStep, bool testEnd)
            : base(OperatinType)
        {
            _message = message;
            _currentStep = currentStep;
            _testEnd = testEnd;
        }

        public string Message
        {
            get { return _message; }
        }

        public int CurrentStep
        {
            get { return _currentStep; }
        }

        public bool TestEnd
        {
            get { return _testEnd; }
        }
    }
}
