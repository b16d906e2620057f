/*
 * Ordered list of application objects built on ReadOnlyList's inner list, adding mutation, lookup
 * and sorting. Add records whether a FailRelObject was ever added, either directly or inside a
 * macro; Remove does not clear that flag. The string indexer searches native objects by key and
 * descends recursively into macros, while GetItem checks only top-level objects by SwID.
 * GetOrderdList sorts the list in place by ExecOrderWeight before returning a read-only view.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization.Formatters.Binary;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Objects
{
    [Serializable]
    public class AppObjects : ReadOnlyList<IAppObject>, IAppObjects
    {
        private bool mbContainsFailRel = false;

        public void Add(IAppObject oAppObj)
        {
            m_innerList.Add(oAppObj);
            // Once the flag is true it stays true. A macro's ContainsFailRel is read only at the
            // moment the macro is added, so later changes inside that macro are not reflected
            // here.
            if (!mbContainsFailRel)
            {
                if (oAppObj is FailRelObject)
                {
                    mbContainsFailRel = true;
                }
                else if (oAppObj is MacroObject)
                {
                    mbContainsFailRel = (oAppObj as MacroObject).ContainsFailRel;
                }
            }
        }

        /// <summary>
        /// Returns the first match in list order, or null if there is none; objects that are
        /// neither NativeObject nor MacroObject are skipped. Example: in the list [macro M holding
        /// a native object with key "A", native object with key "A"], the object inside M is
        /// returned.
        /// </summary>
        public IAppObject this[string key]
        {
            get
            {
                IAppObject oObj;
                MacroObject oMacro;

                for (int nIndex = 0; nIndex <= (m_innerList.Count - 1); nIndex++)
                {
                    oObj = (AppObject)m_innerList[nIndex];
                    if (oObj is NativeObject)
                    {
                        if (oObj.Key == key)
                        {
                            return oObj;
                        }
                    }
                    else if (oObj is MacroObject)
                    {
                        oMacro = (MacroObject)oObj;
                        //search recursive within the macroobject whose 
                        //key may be looked for
                        oObj = ((IAppObjects)oMacro.AppObjects)[key];
                        if (oObj != null)
                        {
                            return oObj;
                        }
                    }
                }
                return null;
            }
        }

        public INativeObject GetItem(string swID)
        {
            // Only the first object with that SwID is considered. If it is not an INativeObject,
            // the result is null even when a later native object has the same SwID.
            IAppObject appObj = m_innerList.Find(no => no.SwID == swID);

            INativeObject nativeObj = appObj as INativeObject;

            return nativeObj;
        }

        public void Remove(IAppObject obj)
        {
            m_innerList.Remove(obj);
        }

        public void RemoveAt(int index)
        {
            m_innerList.RemoveAt(index);
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObject> GetOrderdList()
        {
            // Sorts the shared inner list, so the new order stays for later index access.
            // List.Sort is not stable, so objects with equal weights may change their relative
            // order.
            m_innerList.Sort(new ExecOrderComparer());

            return new ReadOnlyList<IAppObject>(m_innerList);
        }

        public void Sort(IComparer<IAppObject> comparer)
        {
            m_innerList.Sort(comparer);
        }

        #region internal comparer classes

        private class ExecOrderComparer : IComparer<IAppObject>
        {
            public int Compare(IAppObject x, IAppObject y)
            {
                return x.ExecOrderWeight.CompareTo(y.ExecOrderWeight);
            }
        }

        #endregion

        #region IAppObjects Members
        public bool ContainsFailRel
        {
            get
            {
                return this.mbContainsFailRel;
            }
        }
        #endregion
    }
}
