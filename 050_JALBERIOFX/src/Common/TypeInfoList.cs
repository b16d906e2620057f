/*
 * Keeps a duplicate-free list of type infos, resolved from type ids through TypeDefaultManager and
 * re-sorted by TypePriorityComparer whenever an addition changes it. Lists are built from
 * comma-separated id strings and serialized back to the same form. Intersection and ContainsType
 * compare ids by their string form.
 */
using System;
using System.Text;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common
{
    [Serializable]
    public class TypeInfoList : ReadOnlyList<ITypeInfo>, ITypeInfoList
    {
        #region ctors
        public TypeInfoList():this((string)null)
        { }

        /// <summary>
        /// A null or empty string gives an empty list.
        /// </summary>
        public TypeInfoList(string compLst)
        {
            if (!string.IsNullOrEmpty(compLst))
            {
                AddRange(compLst);
            }
        }
        #endregion

        #region ITypeInfoList members

        /// <summary>
        /// Keeps the entries whose id the other list contains and re-resolves each one through Add,
        /// so the result is sorted like any other list; otherSet must be a TypeInfoList for the
        /// lookup.
        /// </summary>
        public ITypeInfoList Intersection(ITypeInfoList otherSet)
        {
            TypeInfoList lst = new TypeInfoList();

            TypeInfoList tlst = otherSet as TypeInfoList;

            for (int i = 0; i <= this.m_innerList.Count - 1; i++)
            {
                ITypeInfo tini = m_innerList[i];

                if (tlst.ContainsType(tini.Id))
                {
                    lst.Add(tini.Id.ToString());
                }
            }

            return lst;
        }

        /// <summary>
        /// add 1 props type id
        /// </summary>
        public void Add(string typeID)
        {
            // Sorts only when the id resolved to a type info not already present.
            if (pAddElement(typeID))
            {
                m_innerList.Sort(new TypePriorityComparer());
            }
        }

        /// <summary>
        /// add range of props types id
        /// </summary>
        /// <param name="types">id list separate by ','</param>
        public void AddRange(string types)
        {
            // Sorts once, after all ids are added, and only if at least one was new. Ids are split
            // on commas without trimming.
            bool isDirt = false;

            if (!string.IsNullOrEmpty(types))
            {
                string[] ids = types.Split(',');
                for (int i = 0; i <= ids.GetUpperBound(0); i++)
                {
                    isDirt |= pAddElement(ids[i]);
                }

                if (isDirt)
                {
                    m_innerList.Sort(new TypePriorityComparer());
                }
            }
        }

        /// <summary>
        /// Joins the ids with commas and no trailing comma; for example, ids 3 and 7 give 3,7.
        /// </summary>
        public string Serialize()
        {
            string sId;

            StringBuilder sb = new StringBuilder();
            int i = 0;

            foreach (ITypeInfo ti in m_innerList)
            {
                TypeInfo innerTi = (TypeInfo)ti;

                sId = innerTi.Id.ToString();
                sb.Append(sId);
                i++;
                if (i < m_innerList.Count)
                {
                    sb.Append(",");
                }
            }
            return sb.ToString();
        }

        public bool ContainsType(int id)
        {
            return ContainsType(id.ToString());
        }

        public bool ContainsType(string id)
        {
            // Linear search comparing each entry's id, rendered as a string, with id.
            return m_innerList.Find(
                  delegate(ITypeInfo ti)
                  {
                      return
                         (ti.Id.ToString() == id);
                  }) != null;
        }

        #endregion

        public override string ToString()
        {
            return Serialize();
        }

        #region helper methods
        /// <summary>
        /// Returns true only when the resolved type info was not already present; duplicate
        /// detection uses Contains on the inner list.
        /// </summary>
        private bool pAddElement(string id)
        {
            bool bRes = false;
            ITypeInfo ti = TypeDefaultManager.CreateInstance().GetTypeInfo(id);

            if (!m_innerList.Contains(ti))
            {
                m_innerList.Add(ti);
                bRes = true;
            }
            return bRes;
        }
        #endregion
    }
}
