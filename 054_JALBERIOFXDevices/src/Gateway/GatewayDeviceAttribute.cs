/*
 * Describes one attribute of a gateway point: names, numbers, type and compatibility strings from
 * the data tables, a bit position, a selection flag and the list of bindings attached to it. The
 * factory creates it, sets its IsCosReadingSupported flag and assigns its bindings; callers then
 * look up a binding by type with GetBinding. Its owning point reads Selected to decide whether the
 * point itself counts as selected.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Converters;
namespace JALBERIO.FX.Devices.Gateway
{
    [Serializable]
    class GatewayDeviceAttribute : IGatewayDevAttribute
    {
        private int m_nGwObjectID;
        private bool m_bIsCosReadingSupported;
        private bool m_bSelected;
        private string m_strDescription;
        private string m_strShortName;
        private string m_strTypeID;
        private string m_strCompatibleList;
        private string m_strAttributeNumber;
        /// <summary>
        /// Bit position taken from the BitNumber data when present; zero otherwise, and always zero
        /// for attributes built by the N2 path.
        /// </summary>
        private int m_nBitSet;
        private IList<IGatewayDevAttribBinding> m_oGwAttribBindingList;
        private IGatewayDevPoint m_oGwPoint;
        private bool m_bIsDisplayWritable;

        internal GatewayDeviceAttribute(IGatewayDevPoint oGwPoint, string strShortname, string Description, string strAttributeNumber, string strTypeID, string strCompatibleList, int nBitSet)
        {
            m_oGwPoint = oGwPoint;
            m_strDescription = Description;
            m_strShortName = strShortname;
            m_strTypeID = strTypeID;
            m_strCompatibleList = strCompatibleList;
            m_nBitSet = nBitSet;
            m_strAttributeNumber = strAttributeNumber;
        }

        public string Description
        {
            get
            {
                return m_strDescription;
            }
        }

        public string ShortName
        {
            get { return m_strShortName; }
            set { m_strShortName = value; }
        }

        public IList<IGatewayDevAttribBinding> Bindings
        {
            get { return m_oGwAttribBindingList; }
            set { m_oGwAttribBindingList = value; }
        }

        public string AttributeNumber
        {
            get { return m_strAttributeNumber; }
            set { m_strAttributeNumber = value; }
        }

        public string SNVTCompatibleList
        {
            get { return m_strCompatibleList; }
        }

        public string SNVTType
        {
            get { return m_strTypeID; }
        }

        /// <summary>
        /// Plain stored flag; the owning GatewayDevPoint reports itself selected whenever any of
        /// its attributes has this set.
        /// </summary>
        public bool Selected
        {
            get { return m_bSelected; }
            set
            {
                m_bSelected = value;
            }
        }

        public int BitSet
        {
            get { return m_nBitSet; }
        }

        /// <summary>
        /// Returns the first binding whose type matches, so a second binding of the same type is
        /// never reached; null when there is no list yet or no match. Callers in the factory check
        /// for null before selecting the result.
        /// </summary>
        public IGatewayDevAttribBinding GetBinding(eBindingType BindingType)
        {
            if (m_oGwAttribBindingList != null)
            {
                foreach (IGatewayDevAttribBinding oBinding in m_oGwAttribBindingList)
                {
                    if (BindingType == oBinding.BindingType)
                    {
                        return oBinding;
                    }
                }
            }
            return null;
        }

        public IGatewayDevPoint GwPoint
        {
            get { return m_oGwPoint; }
        }

        public bool IsCosReadingSupported
        {
            get { return m_bIsCosReadingSupported; }
        }

        /// <summary>
        /// Asks DBase on every read, passing this attribute, so the answer follows DBase's current
        /// data.
        /// </summary>
        public bool IsDisplayWritable
        {
            get
            {
                return DBase.GetInstance().IsDisplayWritable(this);
            }
        }

        public int GatewayObjectID
        {
            get { return m_nGwObjectID; }
            // Rejects zero and negative IDs through Check.Assert before storing the value.
            set
            {
                Check.Assert(value > 0, "GatewayDeviceAttribute.setGatewayObjectID() - Invalid GwObjectID");
                m_nGwObjectID = value;
            }
        }

        /// <summary>
        /// Set by the factory from DBase right after construction, before the attribute is added to
        /// its point.
        /// </summary>
        internal void SetCosReading(bool bSupported)
        {
            m_bIsCosReadingSupported = bSupported;
        }

        internal void SetDisplayWritable(bool bIsDisplayWritable)
        {
            m_bIsDisplayWritable = bIsDisplayWritable;
        }

        public override string ToString()
        {
            return m_strDescription;
        }
    }
}
