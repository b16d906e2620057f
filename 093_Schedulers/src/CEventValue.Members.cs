/*
 * Explicit IStructValue and IValue members of CEventValue. Fields wraps the eventValues list in a
 * ReadOnlyList, IsInvalid always reads false and ignores whatever is assigned to it, and both
 * Serialize and ToSingle throw on every call.
 */
using System;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

partial class CEventValue
{
    private IStructType structType;
    private EventValues eventValues;

    IReadOnlyList<IValue> IStructValue.Fields
    {
        get
        {
            return new ReadOnlyList<IValue>(eventValues);
        }
    }

    bool IValue.IsInvalid
    {
        get
        {
            return false;
        }
        set
        {
        }
    }

    public string Serialize()
    {
        throw new Exception("The method or operation is not implemented.");
    }

    public float ToSingle()
    {
        throw new Exception("The method or operation is not implemented.");
    }
}
