/*
 * Identifies a table by its type plus an optional sub-index, and bases equality, hashing and
 * ordering all on the ToString text. For example, type N2 with sub-index 3 becomes "N2 3", and
 * without a sub-index it is just "N2".
 */
using System;

using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Common.Database
{
   // Utility class to access the different table objects available in the database object.
   public class TableKey : ITableKey, IComparable
   {
      #region private member

      private eDBTable m_Type;

      private object m_subIndex;

      #endregion

      #region public methods

      public TableKey(eDBTable type)
         : this(type, null)
      {
      }

      public TableKey(eDBTable type, object subIndex)
      {
         m_Type = type;
         m_subIndex = subIndex;
      }

      public eDBTable Type
      {
         get
         {
            return m_Type;
         }
      }

      public object subIndex
      {
         get
         {
            return m_subIndex;
         }
      }

      public int CompareTo(object obj)
      {
         return this.ToString().CompareTo(obj.ToString());
      }
      #endregion

      #region egal and hashcode

      /// <summary>
      /// Comparing by text means any object whose ToString matches counts as equal, such as the
      /// string "N2", or int 1 and string "1" as sub-indexes. A null argument throws
      /// NullReferenceException.
      /// </summary>
      public override bool Equals(object obj)
      {
         return this.ToString().Equals(obj.ToString());
      }

      public override int GetHashCode()
      {
         return this.ToString().GetHashCode();
      }
      public override string ToString()
      {
         string ret = this.m_Type.ToString();
         if (m_subIndex != null)
         {
            ret += " " + m_subIndex.ToString();
         }

         return ret;
      }
      #endregion
   };

}
