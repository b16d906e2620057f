/*
 * Base event data types declared outside any namespace. EngineEventArgs carries an OperationStatus
 * and is the base of the connection, network, object and service event args. SerializeEventArgs
 * reports a serialize mode together with its own status type.
 */
using System;
using JALBERIO.FXCommProBacNet.Engine;


[Serializable]
public class EngineEventArgs : EventArgs
{
    OperationStatus _operationStatus;

    public EngineEventArgs(OperationStatus op)
    {
        _operationStatus = op;
    }

    public OperationStatus OperationStatus
    {
        get
        {
            return _operationStatus;
        }
    }
}

/// <summary>
/// Derives straight from EventArgs, so it carries a SerializeOperationStatus rather than an
/// OperationStatus.
/// </summary>
public class SerializeEventArgs : EventArgs
{
    SerializeMode _operation;
    SerializeOperationStatus _operationStatus;

    public SerializeEventArgs(SerializeMode no, SerializeOperationStatus ops)
    {
        _operation = no;
        _operationStatus = ops;
    }

    public SerializeMode SerializeOperation
    {
        get
        {
            return _operation;
        }
    }

    public SerializeOperationStatus SerializeOperationStatus
    {
        get
        {
            return _operationStatus;
        }
    }
}
