/*
 * Holds one named statistic within a category, together with a list of detail entries. Its value
 * and optional maximum are stored as strings, and a percentage is derived from them. Instances
 * sort by category, then by name.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays
{
   class StatisticInfo : IStatisticInfo, IComparable
   {
      public StatisticInfo(string category, string name, Int64 value, Int64 maxValue) : this(category, name, value)
      {
         // This runs after the three-argument constructor has set the other fields and the "-"
         // default. It replaces only the maximum.
         _maxValue = maxValue.ToString();
      }

      public StatisticInfo(string category, string name, Int64 value)
      {
         _category = category;
         _name = name;
         _value = value.ToString();
         _maxValue = "-";
         _details = new List<IStatisticInfo>();
      }


      #region Methods
      internal void AddDetail(IStatisticInfo info)
      {
         _details.Add(info);
      }
      #endregion

      #region Members
      private string _category;
      private string _name;
      private string _value;
      private string _maxValue;
      private IList<IStatisticInfo> _details;

      #endregion

      #region Getters & Setters
      public string Category
      {
         get { return _category; }
      }

      public string Name
      {
         get { return _name; }
      }

      public string Value
      {
         get { return _value; }
      }

      public string MaxValue
      {
         get { return _maxValue; }
      }

      public string Percentage
      {
         get
         {
            Int64 val = Int64.Parse(_value);
            Int64 max;
            string perc = "-";
            // A percentage is computed only when MaxValue parses as a number, so the "-" default
            // yields "-". For example, value 25 and max 200 give 2500 / 200, shown as 12.50%.
            if (Int64.TryParse(_maxValue, out max))
            {
               double per = (double)(val * 100) / max;
               perc = String.Format("{0:F2}%", per);
            }
            return perc;
         }
      }

      public IEnumerable<IStatisticInfo> Details
      {
         get { return _details; }
      }

      #endregion


      #region IComparable Members

      public int CompareTo(object obj)
      {
         // Category decides the order and the name breaks ties. Both use the string CompareTo.
         StatisticInfo other = (StatisticInfo)obj;
         int result = this._category.CompareTo(other._category);
         if (result == 0)
         {
            result = this._name.CompareTo(other._name);
         }

         return result;
      }
      #endregion
   }
}
