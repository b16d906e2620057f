/*
 * Rewrites trend item keys in an apd XML document so they point at new gateway or application
 * objects. Each ConvTrend parses its ItemKey once. A "D1/" key resolves either to an old gateway
 * object, whose output is then searched among the new application objects of the matching device,
 * or to an application object with the same GlobalKey. A trend whose gateway output cannot be
 * found deletes its node at once. ConvTrendsManager creates the trends in document order, and
 * ApplyChanges writes the rebuilt keys and drops later trends that repeat an earlier key.
 */
using System;
using System.Xml;
using System.Collections.Generic;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal class ConvTrend
	{
		private XmlNode       m_oXmlNode;
		private ConvGwObject  m_oOldGwObject;
		private ConvGwObject  m_oNewGwObject;
		private ConvObjectItem m_oOutput;
		private string        m_strItemKey;
		private bool          m_bDeleted;
		private ConvTrendsManager m_oTrendManager;
        string m_strOutputName;
        ConvAppObject m_oAppObject;

		internal ConvTrend(XmlNode oXmlNode, ConvGwDevices oGwDevices, ConvTrendsManager oTrendManager, ConvAppObjects oAppObjects)
		{
			m_oTrendManager = oTrendManager;
			m_oXmlNode = oXmlNode;
			m_strItemKey = oXmlNode.Attributes["ItemKey"].Value;
			string strItemKey = m_strItemKey;

			if (strItemKey.StartsWith("D1/"))
			{
				int        nIndex;
				
				// Slashes count as backslashes only when finding positions. E.g.
				// "D1/GW1\ROU\AHU1_DAT" gives old object key "GW1", and the object text after
				// "\ROU\" is "AHU1_DAT".
				nIndex         = strItemKey.Replace('/', '\\').IndexOf('\\', 3);
				if (nIndex < 0) nIndex = strItemKey.Length;

				// Get Old Gw Object
				string strOldGwObjectKey = strItemKey.Substring(3, nIndex - 3);
				nIndex         = strItemKey.Replace('/', '\\').IndexOf("\\ROU\\");

                string strOntject = strItemKey.Substring(nIndex + 5);

				// Lookup the gateway object amongst the old ones...
				m_oOldGwObject = (ConvGwObject)oGwDevices.GetOldGatewayObject(strOldGwObjectKey);
				if (m_oOldGwObject != null)
				{
                    // Find which device it refers to
                    string strRemainder;
                    // Splits the object text at successive underscores until the prefix names a
                    // device of the old object; e.g. "AHU1_DAT" gives device "AHU1" and remainder
                    // "DAT".
                    ConvGwDevice oOldDevice = ConvUtility.GetDeviceFromObjectItem(m_oOldGwObject, strOntject, out strRemainder);

                    if (oOldDevice != null)
                    foreach (ConvAppObject oNewAppObject in oOldDevice.NewAppObjects)
                    {
                        m_oOutput = oNewAppObject.Profile.FindOutput(strRemainder);
                        if (m_oOutput != null)
                        {
                            m_oNewGwObject = (ConvGwObject)oNewAppObject;
                            break;
                        }
                    }

                    // Also reached when no device matched; the trend is then marked deleted and
                    // its node removed.
                    if (m_oOutput == null)
                    {
                        DeleteXmlNode();
                        return;
                    }
				}
				else  // Or among the application data ....
				{
					foreach (ConvAppObject oAppObject in oAppObjects)
					{
						if (oAppObject.GlobalKey == strOldGwObjectKey)
						{
							m_oAppObject = oAppObject;
							// Keeps everything after "D1/" and the key, e.g. "\ROU\X" from
							// "D1/APP1\ROU\X", so ItemKey can put the object's current GlobalKey
							// in front of it.
							m_strOutputName = strItemKey.Substring(3 + strOldGwObjectKey.Length);
							break;
						}
					}
				}
			}
		}

		#region Properties

		public bool IsLinkedToGwObjectOutput
		{
			get {return m_oOldGwObject != null;}
		}

        public bool IsLinkedToAppObjectOutput
        {
            get { return m_oAppObject != null; }
        }

		public string ItemKey
		{
			get 
			{ 
				// A trend deleted in the constructor still reports IsLinkedToGwObjectOutput but
				// has no output, so callers check Deleted first, as ApplyChanges does.
				if (IsLinkedToGwObjectOutput)
				{
					return "D1/" + m_oNewGwObject.GlobalKey + @"\ROU\" + m_oOutput.Name;
				}
				else if (IsLinkedToAppObjectOutput)
				{
					return "D1/" + m_oAppObject.GlobalKey + m_strOutputName;
				}
                else
                {
                    return m_strItemKey;
                }
			}
		}

		public int Index
		{
			// Position among the non-deleted trends, so deleting an earlier trend shifts it.
			get {return m_oTrendManager.GetTrendIndex(this);}
		}

		public bool Deleted
		{
			get {return m_bDeleted;}
		}

		#endregion

		#region Methods

		internal void DeleteXmlNode()
		{
			m_bDeleted = true;
			m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
			// Clearing the reference means this runs once per trend, and UpdateXmlNode must not
			// follow it.
			m_oXmlNode = null;
		}

		internal void UpdateXmlNode()
		{
			m_oXmlNode.Attributes["ItemKey"].Value = ItemKey;
		}

		#endregion
	}

	/// <summary>
	/// Owns the trends of one document, kept in document order.
	/// </summary>
	class ConvTrendsManager
	{
		XmlDocument       m_oXmlDocApd; // The apd file
		List<ConvTrend>   m_oListTrends = new List<ConvTrend>();

		internal ConvTrendsManager(XmlDocument oXmlDocApd, ConvGwDevices oGwDevices, ConvAppObjects oAppObjects)
		{
			m_oXmlDocApd = oXmlDocApd;

			// Retrieve the trends xml nodes
			XmlNodeList oXmlNodeTrends = m_oXmlDocApd.SelectNodes("Configuration/Trends_Area/Trends/Trend");

			// Iterate through the nodes
			foreach (XmlNode oXmlNodeTrend in oXmlNodeTrends)
			{
				// Get attributes from the xml node
				ConvTrend oTrend = new ConvTrend(oXmlNodeTrend, oGwDevices, this, oAppObjects);
				m_oListTrends.Add(oTrend);
			}
		}

		#region Methods

		internal void ApplyChanges()
		{
			List<string> oAlreadyExistingTrends = new List<string>();

			// Update the trends that must be...
			foreach (ConvTrend oTrend in m_oListTrends)
			{
				if (oTrend.IsLinkedToGwObjectOutput || oTrend.IsLinkedToAppObjectOutput)
				{
					if (!oTrend.Deleted)
					{
						// The first trend to produce a key keeps its node; if two trends rebuild
						// to the same key, only the first remains. Trends linked to neither kind
						// of object are neither updated nor counted.
						if (oAlreadyExistingTrends.Contains(oTrend.ItemKey) == false)
						{
							oTrend.UpdateXmlNode();
							oAlreadyExistingTrends.Add(oTrend.ItemKey);
						}
						else
						{
							oTrend.DeleteXmlNode();
						}
					}
				}
			}
		}
		#endregion

		#region Internal methods

		internal ConvTrend GetTrendByKey(string strTrendKey)
		{
			int nTrendIndex;

			// Look for the first occurence of '\'
			int nIndex = strTrendKey.IndexOf('\\');

			string strSubItemKey;
			if (nIndex != -1)
			{
				// Skips the first two characters and parses the number up to the first backslash
				// or the end. The number is 1-based, so 3 returns m_oListTrends[2], and deleted
				// trends still count here, unlike in GetTrendIndex. Non-digits make int.Parse
				// throw FormatException.
				strSubItemKey = strTrendKey.Substring(2, nIndex - 2);
			}
			else
			{
				strSubItemKey = strTrendKey.Substring(2);
			}

			nTrendIndex = int.Parse(strSubItemKey);
			nTrendIndex--;

			return m_oListTrends[nTrendIndex];
		}

		internal int GetTrendIndex(ConvTrend oTrend)
		{
			// Retrieve the index
			int nIndex = 0;
			// E.g. the list A (deleted), B, C gives C index 1. A trend not in the list gets the
			// count of non-deleted trends.
			foreach (ConvTrend oOtherTrend in m_oListTrends)
			{
				if (!oOtherTrend.Deleted)
				{
					if (oOtherTrend == oTrend)
						break;
					nIndex++;
				}
			}

			return (nIndex);
		}
		#endregion
	}
}
