using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Types
{
  /// <summary>
  /// A class that acts as a container for Type Id, the priority,
  /// and the present given values.
  /// </summary>
  [Serializable]
  public class TypeInfo : ITypeInfo, IComparable
  {
    /// <summary>
    /// Only _id decides Equals and GetHashCode; priority and states do not take part.
    /// </summary>
    private int _id;
    private int _Priority;
    private string _States;

    private eSchedulerType _schedulerType;
    private eEditingType _edType;
    private int m_N2Region;
    private byte m_factor;
    public TypeInfo(int id, int priority, string states) :
      this(id, priority, states, eSchedulerType.NoScheduler, eEditingType.Unknown)
    { }

    /// <summary>
    /// The constructor that initializes the parts to be contained in a 
    /// container.
    /// </summary>
    /// <param name="id"></param>
    /// <param name="priority"></param>
    /// <param name="states"></param>
    /// <param name="schType"></param>
    /// <param name="edType"></param>
    public TypeInfo(int id, int priority, string states, eSchedulerType schType, eEditingType edType)
    {
      _id = id;
      _Priority = priority;
      _States = states;
      _schedulerType = schType;
      _edType = edType;
    }

    #region ITypeInfo Members
    public int Id
    {
      get { return _id; }
    }

    public int Priority
    {
      get { return _Priority; }
    }

    public string DefaultStates
    {
      get { return _States; }
    }

    public eSchedulerType SchedulerType
    {
      get
      {
        return _schedulerType;
      }
      set
      {
        _schedulerType = value;
      }
    }
    public eEditingType EditingType
    {
      get
      {
        return _edType;
      }

      set
      {
        _edType = value;
      }
    }
    public int N2NativeRegion
    {
      get
      {
        return m_N2Region;
      }

      set
      {
        m_N2Region = value;
      }
    }

    public byte Factor
    {
      get
      {
        return m_factor;
      }

      set
      {
        m_factor = value;
      }
    }
    #endregion

    #region IComparable Members

    /// <summary>
    /// Ordering is by Priority ascending, so a lower number comes first. obj must be a TypeInfo or
    /// the cast throws. The subtraction can overflow if the priorities are far apart in sign, but
    /// the file values and the 9000000 defaults stay well within int range.
    /// </summary>
    public int CompareTo(object obj)
    {
      TypeInfo other = (TypeInfo)obj;
      TypeInfo thisInfo = this;
      return thisInfo.Priority - other.Priority;
    }

    public override bool Equals(object obj)
    {
      TypeInfo other = obj as TypeInfo;
      return other != null && Id == other.Id;
    }

    public override int GetHashCode()
    {
      return Id.GetHashCode();
    }
    #endregion
  }

  /// <summary>
  /// A comparer that sorts based on the TypeInfo object's Priority property
  /// </summary>
  [Serializable]
  public class TypePriorityComparer : IComparer<ITypeInfo>
  {
    #region IComparer<ITypeInfo> Members

    /// <summary>
    /// The comparer method that is given to be used to sort the desired list.
    /// </summary>
    /// <param name="x"></param>
    /// <param name="y"></param>
    /// <returns></returns>
    public int Compare(ITypeInfo x, ITypeInfo y)
    {
      // This is the same ordering as CompareTo, but it works on any ITypeInfo rather than only
      // TypeInfo.
      return (x.Priority - y.Priority);
    }

    #endregion
  }
}
