/*
 * Describes a LON configuration property as a network item extended with header, select, flag,
 * resource index and a min/max pair, all plain stored values with no validation. Applicability is
 * set through the inherited property, while scope goes straight into its field; both must be
 * supplied because no parameterless constructor exists.
 */
using System;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON
{
    [Serializable]
    public class LONNetworkCP : LONNetworkItem, ILONNetworkCP
    {
        #region Constructor

        public LONNetworkCP(eLONApplicability applicability, eLONScopeCP scope)
        {
            Applicability = applicability;
            _scope = scope;
        }

        #endregion

        #region Fields

        /// <summary>
        /// String fields start empty rather than null, so readers get an empty string until a value
        /// is set.
        /// </summary>
        private string _header = "";
        private string _select = "";
        private eLONScopeCP _scope;
        private string _flag = "";
        private int _resourceIndex;
        /// <summary>
        /// Min and Max are never checked against each other or against any assigned value.
        /// </summary>
        private int _min;
        private int _max;

        #endregion

        #region Properties

        public string Header
        {
            get { return _header; }
            set { _header = value; }
        }

        public string Select
        {
            get { return _select; }
            set { _select = value; }
        }

        public eLONScopeCP Scope
        {
            get { return _scope; }
            set { _scope = value; }
        }

        public string Flag
        {
            get { return _flag; }
            set { _flag = value; }
        }

        public int ResourceIndex
        {
            get { return _resourceIndex; }
            set { _resourceIndex = value; }
        }

        public int Min
        {
            get { return _min; }
            set { _min = value; }
        }

        public int Max
        {
            get { return _max; }
            set { _max = value; }
        }

        #endregion
    }
}
