/*
 * Defines an attribute whose default, minimum and maximum depend on the unit chosen, with one set
 * of limits per unit ID. The constructor builds a table keyed by unit ID from three dictionaries
 * keyed by unit name, using the unit list to map names to IDs. Callers then get a unit's limits by
 * ID from that table. The keep-float flag is set once in the constructor and read in two places:
 * it picks how the raw value is encoded, and the base class reads it through an overridden
 * property.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.Common.Drawing;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;
using JALBERIO.Utilities.Cloning;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class UnitDependentAttribute : Attribute, IUnitDependentAttribute
    {
        /// <summary>
        /// Holds one unit's limits: the unit ID plus its default, minimum and maximum. It is set
        /// once in the constructor and exposed only through getters, so callers of
        /// GetUnitDependentValues cannot change a stored entry.
        /// </summary>
        [Serializable]
        private class UnitDependentValues : IUnitDependentValues
        {
            private int m_nUnitID;
            private float m_nDefalutValue;
            private float m_nMinValue;
            private float m_nMaxValue;

            internal UnitDependentValues(int nUnitID, float nDefalutValue, float nMinValue, float nMaxValue)
            {
                this.m_nUnitID = nUnitID;
                this.m_nDefalutValue = nDefalutValue;
                this.m_nMinValue = nMinValue;
                this.m_nMaxValue = nMaxValue;
            }

            #region IUnitDependentValues Members

            public float DefaultValue
            {
                get { return this.m_nDefalutValue; }
            }

            public float MaxValue
            {
                get { return this.m_nMaxValue; }
            }

            public float MinValue
            {
                get { return this.m_nMinValue; }
            }

            public int UnitID
            {
                get { return this.m_nUnitID; }
            }

            #endregion
        }

        private CloneByRefWrapper<IType> m_oOriginalTypeWrapper = new CloneByRefWrapper<IType> ();
        private bool m_bKeepFloat = false;
        private bool mbIsDifferential = false;
        /// <summary>
        /// Maps each unit ID to its limits. It is filled only in the constructor, and
        /// GetUnitDependentValues reads it afterwards.
        /// </summary>
        private Dictionary<int, IUnitDependentValues> m_oDictUnitDependentValues = new Dictionary<int, IUnitDependentValues> ();

        public UnitDependentAttribute(string strName, IType oType, IType oOriginalType, bool bVisible, FWInfo oFwInfo, 
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INameValueCouple<int, string>> oUnitIDList, Dictionary<string, float> oDictDefaultValues, Dictionary<string, float> oDictMinValues, Dictionary<string, float> oDictMaxValues,
            bool bKeepFloat, bool bIsDifferential) : base (strName, bVisible, eAttributeType.UnitDependent, oType, oFwInfo)
        {
            // If any of the three dictionaries is null, no unit is added. The table stays empty
            // and every lookup by unit ID then returns null.
            if (oDictDefaultValues != null && oDictMinValues != null && oDictMaxValues != null)
            {
                foreach (INameValueCouple<int, string> oCouple in oUnitIDList)
                {
                    // The three dictionaries are keyed by the unit's name, but the entry is stored
                    // under its numeric ID. For example, a couple with name "mm" and value 3 reads
                    // each dictionary at "mm" and stores the result under key 3. A name missing
                    // from any dictionary makes the indexer throw, and two couples with the same
                    // ID make Add throw.
                    float nDefalutValue = oDictDefaultValues[oCouple.Name];
                    float nMinValue = oDictMinValues[oCouple.Name];
                    float nMaxValue = oDictMaxValues[oCouple.Name];

                    IUnitDependentValues oValues = new UnitDependentValues(oCouple.Value, nDefalutValue, nMinValue, nMaxValue);
                    this.m_oDictUnitDependentValues.Add(oCouple.Value, oValues);
                }
            }
            this.m_oOriginalTypeWrapper.Object = oOriginalType;
            this.m_bKeepFloat = bKeepFloat;
            this.mbIsDifferential = bIsDifferential;
        }


        /// <summary>
        /// With keep-float set, the current Value is encoded against the original type kept in the
        /// wrapper. Otherwise the attribute itself is passed to the converter.
        /// </summary>
        override public byte[] GetRawValue()
        {
            byte[] raw = null;
            if (m_bKeepFloat)
            {
                raw = Converter.ValueToRaw(this.m_oOriginalTypeWrapper.Object, this.Value, true);
            }
            else
            {
                raw = Converter.ValueToRaw(this, true);
            }
            return raw;
        }

        #region IUnitDependentAttribute Members

        public bool IsDifferential
        {
            get { return this.mbIsDifferential; }
        }

        /// <summary>
        /// Returns null when the unit ID has no entry, for example when the constructor got a null
        /// dictionary.
        /// </summary>
        public IUnitDependentValues GetUnitDependentValues(int nUnitID)
        {
            IUnitDependentValues oUnitDependentValues = null;
            this.m_oDictUnitDependentValues.TryGetValue(nUnitID, out oUnitDependentValues);

            return oUnitDependentValues;
        }

        protected override bool KeepFloatType
        {
            get
            {
                    return this.m_bKeepFloat;
            }

        }

        #endregion
    }
}
