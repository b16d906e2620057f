using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Conditions
{
    /// <summary>
    /// A system condition: an expression over network items, and the keys of the elements that use it.
    /// </summary>
    [Serializable]
    public class Condition : ICondition
    {
        private string m_strName;
        private string m_strDescription;
        private string m_strExpression;
        private IList<string> m_LinkedElementKeys = new List<string>();
        private IList<INetworkItem> m_Variables = new List<INetworkItem>();

        public Condition()
            : this(String.Empty, String.Empty)
        {
        }

        public Condition(string name, string description)
        {
            m_strName = name;
            m_strDescription = description;
        }

        public string Name
        {
            get { return m_strName; }
            set { m_strName = value; }
        }

        public string Description
        {
            get { return m_strDescription; }
            set { m_strDescription = value; }
        }

        public IList<string> LinkedElementKeys
        {
            get { return m_LinkedElementKeys; }
            set { m_LinkedElementKeys = value; }
        }

        public string Expression
        {
            get { return m_strExpression; }
            set { m_strExpression = value; }
        }

        /// <summary>
        /// ConditionListEvaluator reads the list as a List&lt;INetworkItem&gt;, so a set list is copied into one.
        /// </summary>
        public IList<INetworkItem> Variables
        {
            get { return m_Variables; }
            set { m_Variables = (value == null) ? new List<INetworkItem>() : new List<INetworkItem>(value); }
        }

        /// <summary>
        /// Orders conditions by name.
        /// </summary>
        public int CompareTo(object obj)
        {
            ICondition other = obj as ICondition;
            if (other == null) return 1;
            return String.Compare(m_strName, other.Name, StringComparison.Ordinal);
        }

        public override string ToString()
        {
            return m_strName;
        }
    }
}
