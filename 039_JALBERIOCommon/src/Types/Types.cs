/*
 * Wraps a read-only list of IType values, adds to it and finds entries by name, and maps numeric
 * IDs and type kinds to scheduler and editing categories.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Signals;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Types
{
  [Serializable]
  internal class Types : ReadOnlyList<IType>
  {
    public Types(IEnumerable<IType> innerList)
      : base(innerList)
    { }

    public Types(int capacity)
    {
      m_innerList.Capacity = capacity;
    }

    internal void Add(IType type)
    {
      m_innerList.Add(type);
    }

    /// <summary>
    /// Matches on exact, case-sensitive equality of Name.
    /// </summary>
    internal IType GetTypeByName(string name)
    {
      return base.Find(delegate(IType t) { return (t.Name == name); });
    }
  }

  internal static class TypesUtility
  {
    public static eSchedulerType GetSchedulerType(int numericID)
    {
      eSchedulerType schedulerType = eSchedulerType.NoScheduler;
      // IDs that eSchedulerType does not define fall back to NoScheduler instead of being cast to
      // an undefined enum value.
      if (Enum.IsDefined(typeof(eSchedulerType), numericID))
      {
        schedulerType = (eSchedulerType)numericID;
      }
      return schedulerType;
    }

    public static eEditingType GetEditingType(IType t)
    {
      // The order of checks decides the result: signal types come first, then the listed
      // NumericIDs, then the interface checks, so a numeric type with NumericID 95 gets
      // TimeStateAndTimerValue, not Numeric.
      if (t is ISignalType)
      {
        return eEditingType.None;
      }


      switch (t.NumericID)
      {
        case 40050:
        case 40051:
        case 40060:
        case 40061:
        case 40070:
          return eEditingType.NumberTextStates;

        case 95:
          return eEditingType.TimeStateAndTimerValue;

        case 4003:
          return eEditingType.BinaryStates;
      }

      // Only the 2, 4 and 8 byte simple native types map to Numeric; every other native type maps
      // to NumberValue.
      if (t is INumericType)
      {
        eNativeType nt = (t as INumericType).NativeType;
        switch (nt)
        {
          case eNativeType.SimpleNumeric_2Byte:
          case eNativeType.SimpleNumeric_4Byte:
          case eNativeType.SimpleNumeric_8Byte:
            return eEditingType.Numeric;

          default:
            return eEditingType.NumberValue;
        }
      }

      if (t is IEnumType)
      {
        return eEditingType.Enum;
      }
      if (t is IStructType)
      {
        return eEditingType.GenericStruct;
      }
      if (t is ITextType)
      {
        return eEditingType.Time;
      }

      // Reached only when t matches none of the checks above.
      return eEditingType.Unknown;
    }
  }
}
