/*
 * Collects the Sys91 points of one gateway device, one per child node, keyed by upper-cased short
 * name. Each point builds its attributes from its N2Points child. Merge adds unknown points and
 * merges attributes into known ones.
 */
using System.Xml;
using System.Collections.Generic;
namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    internal class ConvSys91GwPoints : IConvGwPoints, IEnumerable<IConvGwPoint>
	{
		private ConvGwDevice m_oGwDevice;

        readonly Dictionary<string, IConvGwPoint> m_oDictGwPoints = new Dictionary<string, IConvGwPoint>();

		internal ConvSys91GwPoints(ConvGwDevice oGwDevice)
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
				// Unlike the N2 collection, no node is skipped; a second node with the same name,
				// compared upper-cased, makes Add throw ArgumentException.
				IConvGwPoint oGwPoint = new ConvSys91GwPoint(oXmlNodeN2Object, m_oGwDevice);
				oGwPoint.Attributes.Build(oXmlNodeN2Object.SelectSingleNode("N2Points"));

				m_oDictGwPoints.Add(oGwPoint.Key, oGwPoint);
			}

			return true;
		}

		public IConvGwPoint GetItem(string strKey)
		{
			IConvGwPoint oResult;
            // The key is upper-cased before lookup to match how Key is built, so "mod1" finds the
            // point stored as "MOD1"; strKey must not be null.
            m_oDictGwPoints.TryGetValue(strKey.ToUpper(), out oResult);
			return oResult;
		}

		public bool Equals(IConvGwPoints oGwPoints)
		{
			// Always reports equality, whatever oGwPoints holds.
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
                    // The incoming instance is stored as is and shared with oGwPoints.
                    m_oDictGwPoints.Add(oGwPoint.Key, oGwPoint);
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
					// Case-sensitive comparison; the first match in dictionary order wins, or null
					// if none matches.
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
            return (IEnumerator<IConvGwPoint>)m_oDictGwPoints.Values.GetEnumerator();
		}

		#endregion

		#region IEnumerable Members

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
            return (System.Collections.IEnumerator)m_oDictGwPoints.Values.GetEnumerator();
		}
		#endregion
	}
}
