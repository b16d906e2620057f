/*
 * Holds an application's list of conditions and answers lookups over it, either by exact condition
 * name or by a variable key. The variable-key lookup matches the key against each condition's
 * Variables list. Both key overloads go through GetConditionsByKey, so they share its matching
 * rules.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Conditions
{
    /// <summary>
    /// The system conditions of an application.
    /// </summary>
    [Serializable]
    public class ConditionContainer : IConditionContainer
    {
        private IList<ICondition> m_Conditions = new List<ICondition>();

        public IList<ICondition> Conditions
        {
            get { return m_Conditions; }
            // The setter stores the given list as is, without copying it.
            set { m_Conditions = value; }
        }

        public bool FindConditionByName(string name)
        {
            foreach (ICondition oCondition in m_Conditions)
            {
                // Names are compared with ordinal, case-sensitive string equality, and the first
                // match ends the scan.
                if (oCondition.Name == name) return true;
            }
            return false;
        }

        /// <summary>
        /// True when a condition uses the variable with the given key.
        /// </summary>
        public bool FindConditionByKey(string key)
        {
            return GetConditionsByKey(key).Count > 0;
        }

        public bool FindConditionByKey(INetworkItem item)
        {
            // The item's Key is read directly, so the item must not be null.
            return FindConditionByKey(item.Key);
        }

        public IList<ICondition> GetConditionsByKey(string key)
        {
            IList<ICondition> oResult = new List<ICondition>();
            foreach (ICondition oCondition in m_Conditions)
            {
                // A condition with no variable list is skipped rather than failing the search.
                if (oCondition.Variables == null) continue;
                foreach (INetworkItem oVariable in oCondition.Variables)
                {
                    if (oVariable.Key == key)
                    {
                        oResult.Add(oCondition);
                        // The break adds each condition at most once, even if several of its
                        // variables share the key. Results keep the order of the condition list.
                        break;
                    }
                }
            }
            return oResult;
        }
    }
}
