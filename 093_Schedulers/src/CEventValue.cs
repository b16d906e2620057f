/*
 * Presents an event as a struct value: its type is the event type as a struct type, its fields are
 * the given values wrapped in EventValues, and it is never invalid or default.
 */
using System;
using JALBERIO.Common.Types;

partial class CEventValue : IStructValue
{
    public CEventValue(IType eventType, IValue[] eventValues)
    {
        // A type that is not an IStructType throws InvalidCastException here.
        structType = (IStructType)eventType;
        this.eventValues = new EventValues(eventValues);
    }

  
    public IStructType Type
    {
        get
        {
            return structType;
        }
    }

    public IValues Fields
    {
        get
        {
            return eventValues;
        }
    }
    
    #region IValue Members

    IType IValue.Type
    {
        get 
        {
            return structType;
        }
    }

    public bool IsInvalid
    {
        get
        {
            return false;
        }
    }

    public bool IsDefault
    {
        get
        {
            return false;
        }
    }

    #endregion
}
