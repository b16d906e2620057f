/*
 * Extends LONNetworkCP with a list of linked ILONNetworkNV items and an AlwaysCreate flag, and
 * both constructors fix the base scope to SCIsUnique. The second constructor builds one from any
 * ILONNetworkCP by copying its settings, so the copy can then carry links the source does not.
 */
namespace JALBERIO.FX.Profiles.LON
{
    using System;
    using System.Collections.Generic;
    using JALBERIO.Common.Network.LON;

    [Serializable]
    public class LONNetworkTuningCP : LONNetworkCP, JALBERIO.Common.Network.LON.ILONTuningCP
    {
        private bool m_bAlwaysCreate;
        /// <summary>
        /// Created with the field, so the list is never null and starts empty under both
        /// constructors; the copying constructor does not copy links.
        /// </summary>
        private List<ILONNetworkNV> _listLinkedItem = new List<ILONNetworkNV>();

        #region Constructor
        public LONNetworkTuningCP() : base(default(eLONApplicability), eLONScopeCP.SCIsUnique)
        {
        }

        /// <summary>
        /// oLonCP must not be null, as the base call reads it first; its scope is not copied, so
        /// the result is SCIsUnique whatever the source had.
        /// </summary>
        public LONNetworkTuningCP(ILONNetworkCP oLonCP) : base(oLonCP.Applicability, eLONScopeCP.SCIsUnique)
        {
            this.Direction = oLonCP.Direction;
            this.FunctionalBlock = oLonCP.FunctionalBlock;
            this.IsPermanent = oLonCP.IsPermanent;
            this.IsSystemVariable = oLonCP.IsSystemVariable;
            this.LONIndex = oLonCP.LONIndex;
            this.Min = oLonCP.Min;
            this.Max = oLonCP.Max;
            this.Name = oLonCP.Name;
            this.NetworkItem = oLonCP.NetworkItem;
            this.OnTheNetwork = oLonCP.OnTheNetwork;
            this.ResourceIndex = oLonCP.ResourceIndex;
            this.Select = oLonCP.Select;
            this.SelfDocumentation = oLonCP.SelfDocumentation;
            this.Type = oLonCP.Type;
            this.Value = oLonCP.Value;
        }
        #endregion

        #region Properties
        public IList<ILONNetworkNV> LinkedItems
        {
            get { return _listLinkedItem; }
        }

        /// <summary>
        /// Returns the same list instance as LinkedItems, so an add through one is seen through the
        /// other.
        /// </summary>
        public IList<ILONNetworkNV> LinkedItem
        {
            get { return _listLinkedItem; }
        }

        public bool AlwaysCreate
        {
            set { m_bAlwaysCreate = value; }
            get { return m_bAlwaysCreate; }
        }

        #endregion
    }
}
