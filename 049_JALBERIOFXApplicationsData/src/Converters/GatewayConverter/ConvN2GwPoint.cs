/*
 * Represents one N2 gateway point with its device, name, region and point number. It owns its
 * attribute set, which the constructor creates empty and the caller fills through
 * Attributes.Build. Its Key is the upper-cased short name, so collections match it regardless of
 * case, and it counts as enabled when any attribute is.
 */
using System;
using JALBERIO.Utilities;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvN2GwPoint : IConvGwPoint
	{
		private ConvGwDevice m_oGwDevice;
		string m_strShortName;
		string m_strRegionID;
		IConvGwAttributes m_oAttributes;
		string m_strPointID;

		internal ConvN2GwPoint(ConvGwDevice oGwDevice, string strShortName, string strRegionID, string strPointID)
		{
			m_oGwDevice = oGwDevice;
			m_strShortName = strShortName;
			m_strRegionID = strRegionID;
			m_strPointID = strPointID;

			m_oAttributes = new ConvN2GwAttributes(this);
		}

		#region IConvGwPoint Members

		public string ID
		{
			get	{ return (m_strPointID); }
		}

		public string ShortName
		{
			get { return m_strShortName; }
		}

		public string TypeID
		{
			// Exposes the region ID passed in, which ConvN2GwPoints takes from the item's ItemType
			// text.
			get { return m_strRegionID; }
		}

		public IConvGwAttributes Attributes
		{
			get	{ return m_oAttributes;	}
		}

		public ConvGwDevice Device
		{
			get { return m_oGwDevice; }
		}

		public string Key
		{
			get { return m_strShortName.ToUpper();}
		}

		public string Description
		{
			get { return m_strShortName; }
		}

		public bool Enabled
		{
			get 
            {
                foreach (IConvGwAttribute oAttribute in Attributes)
                {
                    if (oAttribute.Enabled)
                    {
                        return true;
                    }
                }

                // Also false when the point has no attributes.
                return false;
            }
        }
		#endregion

        #region Overriden methods

        public override string ToString()
        {
            return m_strShortName;
        }
        #endregion
    }
}
