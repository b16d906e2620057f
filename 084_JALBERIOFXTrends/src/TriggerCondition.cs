/*
 * Describes a trend trigger as an item key, a comparison type and a byte value. The linked item is
 * not serialized and must be assigned through LinkedItem before ValueAsString or ToString is read,
 * because both read its name and type. ValueAsString joins the item's complete name, an operator
 * and the name of the enum state that matches the byte.
 */
using System;
using JALBERIO.Common.Items;

using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Trends;


namespace JALBERIO.FX.Trends
{
	[Serializable]
	public class TriggerCondition : ITriggerCondition
	{
		private	string		m_strItemKey;
		private	eTriggerConditionType m_eTriggerCondition;
		private	byte		m_nValue;

        /// <summary>
        /// Not serialized, so after a serialization round trip this is null until LinkedItem is set
        /// again.
        /// </summary>
        [NonSerialized]
        IApplicationItem m_oLinkedItem;

	    public	TriggerCondition(String strItemKey, eTriggerConditionType TriggerConditionType, byte nValue)
		{
			m_strItemKey = strItemKey;
			m_eTriggerCondition = TriggerConditionType;
			m_nValue = nValue;
		}

		public string	LinkedItemKey
		{
			get { return m_strItemKey; }
			set { m_strItemKey = value; }
		}
		
		public eTriggerConditionType TriggerConditionType
		{
			get { return m_eTriggerCondition; }
			set { m_eTriggerCondition = value; }
		}

		/// <summary>
		/// Raw byte that ValueAsString resolves to a state name of the item's enum type.
		/// </summary>
		public byte ValueAsByte
		{
			get { return m_nValue; }
		}

		public string ValueAsString
		{
			get 
			{
				String strOperator = null;
                String strRetVal;
                String strValue;
                IType oType;

                // Get the item name 
                strRetVal = m_oLinkedItem.CompleteName;

                // Get the type
                oType = m_oLinkedItem.Type;
                // A TypeOverride, when present, takes the place of the item's own type for the
                // state lookup.
                if(m_oLinkedItem.TypeOverride != null)
                {
                    oType = m_oLinkedItem.TypeOverride;
                }

                // Check whether this an enumerated type
                IEnumType oEnum = oType as IEnumType;
                // Only an enum type can turn the byte into a state name, so any other type gives
                // "(none)" without the item name.
                if (oEnum == null) return "(none)";
                
                // Get the value in enum
                strValue = oEnum.States.GetStateByValue(m_nValue).Name;

                // Get the operation
                switch (m_eTriggerCondition)
                {
                    // A condition type outside these four cases leaves strOperator null, which
                    // concatenation treats as empty. For example, an item named Pump1 with Equal
                    // and state On gives "Pump1 = On".
                    case eTriggerConditionType.Different:
                        strOperator = " <> ";
                        break;
                    case eTriggerConditionType.Equal:
                        strOperator = " = ";
                        break;
                    case eTriggerConditionType.High:
                        strOperator = " > ";
                        break;
                    case eTriggerConditionType.Low:
                        strOperator = " < ";
                        break;
                }

                return strRetVal + strOperator + strValue;					
			}
		}

        /// <summary>The condition as the trends grid shows it: its ValueAsString.</summary>
        public override string ToString()
        {
            return ValueAsString;
        }

        public IApplicationItem LinkedItem
        {
            get { return m_oLinkedItem; }
            set { m_oLinkedItem = value; }
        }
	}
}
