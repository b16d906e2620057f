/*
 * Represents one slave end of a continuation, keeping its drawing location, the targets it feeds
 * and a key made of the parent continuation's Id plus a numbered suffix. The suffix is not set by
 * the constructor. CalculateKey fills it by numbering this slave one above the highest index found
 * among the parent's slaves at that moment.
 */
using System;

using JALBERIO.Utilities.Drawing;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Common.Drawing
{
    /// <summary>
    /// Implements a Slave continuation object
    /// </summary>
    [Serializable]
    internal class ContinuationSlave : IContinuationSlave
    {
        /// <summary>
        /// The parent is required from the start because both Key and CalculateKey read it.
        /// </summary>
        internal ContinuationSlave(IContinuation parent) 
        { 
            m_parent = parent; 
        }

        #region Variables

        private GraphicPoint m_Location;

        private IContinuation m_parent;

        private string m_strKey;

        /// <summary>
        /// Each slave starts with its own empty target list.
        /// </summary>
        private ITargets m_targetList = new Targets();

        #endregion

        #region Properties

        public GraphicPoint Location
        {
            get { return m_Location; }
            set { m_Location = value; }
        }

        public IContinuation Parent
        {
            get { return m_parent; }
        }

        public string Key
        {
            // Before CalculateKey runs the suffix is null, and concatenating null yields just the
            // parent's Id.
            get { return m_parent.Id + m_strKey; }
        }

        public void CalculateKey()
        {
            m_strKey = pGetContinuationSlaveKey();
        }

        public JALBERIO.Common.Types.IType ConnectedType
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        [Obsolete("Not Implemented", true)]
        public JALBERIO.Common.Items.IApplicationItem ApplicationProfileTerminalItem
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        [Obsolete("Not Implemented", true)]
        public bool ExternalConnected
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        [Obsolete("Not Implemented", true)]
        public bool InternalConnected
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        public bool IsContinuation
        {
            get { return true; }
        }

        public ITargets Targets
        {
            get { return m_targetList; }
        }

        #endregion
        #region Functions

        /// <summary>
        /// For each slave key, walks back from the end to the last non-digit and parses the digits
        /// after it. For example, keys "C7\S1" and "C7\S3" give 1 and 3, so the result is "\S4";
        /// with no slaves the result is "\S1".
        /// </summary>
        private string pGetContinuationSlaveKey()
        {
            int maxIndex = 0;
            foreach (IContinuationSlave slave in m_parent.Slaves)
            {
                char[] keyChars = slave.Key.ToCharArray();
                int index = 0;
                for (int j = keyChars.Length - 1; j > -1; j--)
                {
                    if (!char.IsDigit(keyChars[j]))
                    {
                        // The index now points at the first digit of the trailing run. If the
                        // whole key is digits it stays 0 and the whole key is parsed.
                        index = j + 1;
                        break;
                    }
                }
                // A key with no trailing digits leaves an empty substring here, and int.Parse then
                // throws FormatException.
                int slaveIndex = int.Parse(slave.Key.Substring(index));
                maxIndex = Math.Max(slaveIndex, maxIndex);
            }
            return @"\S" + (++maxIndex).ToString();
        }


        #endregion
    }
}
