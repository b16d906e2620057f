/*
 * Read-only diagnostics that IP2PBinding exposes through DiagnosticInfo: current state and
 * sub-state, error class, code and type as text, and the last failure time and failure count.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    public interface IDiagnosticInfo
    {
        string CurrentState
        {
            get;
        }
        string CurrentSubState
        {
            get;
        }
        string ErrorClass
        {
            get;
        }
        string ErrorCode
        {
            get;
        }
        string ErrorType
        {
            get;
        }
        DateTime LastFailureTime
        {
            get;
        }
        int NumberOfFailures
        {
            get;
        }

    }
}
