/*
 * Collects the N2 points of one gateway device from a list of N2 object nodes, keyed by
 * upper-cased short name. Build creates each point and has it build its own attributes from the
 * same N2Points node. Merge and Equals combine or compare two such collections point by point and
 * hand the attribute work to the attribute sets.
 */
using System.Xml;
using System.Collections.Generic;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvN2GwPoints : IConvGwPoints, IEnumerable<IConvGwPoint>
	{
		private ConvGwDevice m_oGwDevice;

        readonly Dictionary<string, IConvGwPoint> m_oDictGwPoints = new Dictionary<string, IConvGwPoint>();

		internal ConvN2GwPoints(ConvGwDevice oGwDevice)
		{
			m_oGwDevice = oGwDevice;
		}

		#region Overriden methods

		public override string ToString()
		{
			return m_oDictGwPoints.Count.ToString();
		}

		#endregion

		#region IConvGwPoints Members

		public bool Build(XmlNode oXmlNodeN2Objects)
		{
			foreach (XmlNode oXmlNodeN2Object in oXmlNodeN2Objects.ChildNodes)
			{
				// Only the first Item under N2Points supplies the name, type and number; the other
				// Items only feed the attributes built below.
				XmlNode oXmlNodeUserName = oXmlNodeN2Object.SelectSingleNode("N2Points/Item/UserName");
				XmlNode oXmlNodeType     = oXmlNodeN2Object.SelectSingleNode("N2Points/Item/ItemType");
				XmlNode oXmlNodeID       = oXmlNodeN2Object.SelectSingleNode("N2Points/Item/ItemNumber");

				// Objects without an ItemType are skipped. An object that has an ItemType but no
				// UserName or ItemNumber makes InnerText throw NullReferenceException.
				if (oXmlNodeType == null)
					continue;

				// E.g. "AHU1_ZN_T_PV" on device "AHU1" gives "ZN_T_PV"; cutting at the last
				// underscore below then gives the point name "ZN_T".
				string strGwPointName = ConvUtility.GetObjectItemPart(m_oGwDevice, oXmlNodeUserName.InnerText);
				Check.Assert(strGwPointName != null, "N2GwPoints.Build() - Can't retrieve ObjectItem part from \"" + oXmlNodeUserName.InnerText + "\"");

				int i = strGwPointName.LastIndexOf('_');
				Check.Assert(i != -1, "N2GwPoints.Build() - Gateway Point \"" + strGwPointName + "\" doesn't contain the expected underscore");

				strGwPointName = strGwPointName.Substring(0, i);

				if (oXmlNodeType != null)
				{
					string strType = oXmlNodeType.InnerText;
					string strID   = oXmlNodeID.InnerText;

					IConvGwPoint oGwPoint = new ConvN2GwPoint(m_oGwDevice, strGwPointName, strType, strID);
					oGwPoint.Attributes.Build(oXmlNodeN2Object.SelectSingleNode("N2Points"));

					// Duplicate point names, compared upper-cased, make Add throw
					// ArgumentException.
					m_oDictGwPoints.Add(oGwPoint.Key, oGwPoint);
				}
			}

			return true;
		}

		public IConvGwPoint GetItem(string strKey)
		{
            IConvGwPoint oResult;
            // The key is not upper-cased here, so callers must pass a point Key; a miss returns
            // null.
            m_oDictGwPoints.TryGetValue(strKey, out oResult);
			return oResult;
		}

		public bool Equals(IConvGwPoints oGwPoints)
		{
			// The comparison runs one way only: points present only in oGwPoints do not make the
			// result false.
			foreach (IConvGwPoint oMyGwPoint in m_oDictGwPoints.Values)
			{
				// Retrieve corresponding point in the given points
				IConvGwPoint oGwPoint = oGwPoints.GetItem(oMyGwPoint.Key);

				// If not found -> not equal!
				if (oGwPoint == null)
					return false;

				// If found compare attributes
				if (oMyGwPoint.Attributes.Equals(oGwPoint.Attributes) == false)
					return false;
			}

			return true;
		}

		public void Merge(IConvGwPoints oGwPoints)
		{
			foreach (IConvGwPoint oGwPoint in oGwPoints)
			{
				// If not found -> add it
				IConvGwPoint oMyGwPoint = GetItem(oGwPoint.Key);

				if (oMyGwPoint == null)  // Add this one
				{
					// The point object from the other collection is added as is, so both
					// collections then share that instance.
					m_oDictGwPoints.Add(oGwPoint.Key , oGwPoint);
				}
				else  // Merge attributes
				{
					oMyGwPoint.Attributes.Merge(oGwPoint.Attributes);
				}
			}
		}

		public int Count
		{
			get { return m_oDictGwPoints.Count; }
		}

		public IConvGwAttribute FindFirstMatchingAttribute(string strKey)
		{
			foreach (IConvGwPoint oGwPoint in this)
			{
				foreach (IConvGwAttribute oGwAttribute in oGwPoint.Attributes)  
				{
					// Attribute keys are compared with case-sensitive ==; the first match in
					// dictionary enumeration order is returned, or null if none matches.
					if (oGwAttribute.Key == strKey)
					{
						return oGwAttribute;
					}
				}
			}

			return null;
		}

		#endregion

		#region IEnumerable<IConvGwPoint> Members

		public IEnumerator<IConvGwPoint> GetEnumerator()
		{
            return m_oDictGwPoints.Values.GetEnumerator();
		}

		#endregion

		#region IEnumerable Members

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
            return m_oDictGwPoints.Values.GetEnumerator();
		}
		#endregion
	}
}
