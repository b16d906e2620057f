/*
 * Holds an ordered list of IValue items that grows through Add or AddRange. Serialize and ToString
 * render the items as brace-wrapped, space-separated text, and isSameType compares the types of
 * two Value objects.
 */
using System.Collections.Generic;
using System;
using System.Text;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Types
{
  [Serializable]
  internal class Values : ReadOnlyList<IValue>, IStringConvertable
  {
    internal Values()
    { }

    public Values(IEnumerable<IValue> values)
      : base(values)
    { }
    public void Add(IValue v)
    {
      m_innerList.Add(v);
    }

    public void AddRange(Values v)
    {
      m_innerList.AddRange(v);
    }
    
    /// <summary>
    /// A null paired with a non-null value returns false at once; when both Type properties are
    /// null the values count as the same, and otherwise the types are compared with AbstractType's
    /// == operator.
    /// </summary>
    public static bool isSameType(Value v1, Value v2)
    {
      AbstractType t1;
      AbstractType t2;
      bool isSame = false;
      if ((v1 == null && v2 != null) || (v2 == null && v1 != null))
      {
        return false;
      }
      else
      {
        object type1 = v1.Type;
        object type2 = v2.Type;
        if(type1 == null || type2 == null)
        {
          isSame = (type1 == null && type2 == null);
        }
        else
        {
          t1 = (AbstractType)type1;
          t2 = (AbstractType)type2;
          isSame = (t1 == t2);
        }
      }
      return isSame;
    }

    #region IStringConvertable Members

    public string Serialize()
    {
      StringBuilder sb = new StringBuilder();
      sb.Append("{");
      int offset = 1;
      // Each element is cast to Value, so every item must be a Value. For example, two values that
      // serialize to "1" and "2" give "{1 2}", and an empty list gives "{}".
      foreach (Value v in m_innerList)
      {
        IStringConvertable iscv = v;
        sb.Append(iscv.Serialize());
        // Comparing the counter with Count skips the separator after the last element, so no
        // trailing space is written.
        if (offset != m_innerList.Count)
        {
          sb.Append(" ");
        }
        offset++;
      }
      sb.Append("}");
      return sb.ToString();
    }
    #endregion

    #region Overridden methods from base class

    /// <summary>
    /// Uses the same layout as Serialize, but with each value's ToString.
    /// </summary>
    public override string ToString()
    {
      StringBuilder sb = new StringBuilder();
      sb.Append("{");
      int offset = 1;
      foreach (Value v in m_innerList)
      {
        sb.Append(v.ToString());
        if (offset != m_innerList.Count)
        {
          sb.Append(" ");
        }
        offset++;
      }
      sb.Append("}");
      return sb.ToString();
    }
    #endregion    
  }
}
