/*
 * Read-only event data for a progress report: a message, the current step and whether the test has
 * ended. The one-argument constructor is for plain messages and sets the step to 0 and the end
 * flag to false.
 */
using System;

namespace JALBERIO.CommPro.VMA
{
    public class ProgressMessageEventArgs : System.EventArgs
    {
        private string _message;
        private int _currentStep;
        private bool _testEnd;
        public ProgressMessageEventArgs(string message)
        {
            _message = message;
            _currentStep = 0;
            _testEnd = false;
        }
        public ProgressMessageEventArgs(string message, int currentStep, bool testEnd)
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
