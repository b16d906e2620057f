using System;

namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// This class manages the information point link
	/// </summary>
	internal class InfoPoint
	{
		// Constructor, downlaods the line of the existing info point from the .webvus XML file
		internal InfoPoint(System.Xml.XmlNode oXmlNode, GwDevices oGwDevices, TrendsManager oTrendsManager, EventsManager oEventsManager, AppObjects oAppObjects)
		{
			m_oXmlNode = oXmlNode;
			// Gets the info point key
			m_strItemKey = oXmlNode.Attributes["AMKey"].Value;

			#region Check for Gateway Objects

			// Check if the info point is linked to a Gateway object
			if (m_strItemKey.StartsWith("D1/"))
			{
				int n;

				// Gets the key of the Gateway Object
				n = m_strItemKey.Replace('/', '\\').IndexOf('\\', 3);
				if (n < 0) n = m_strItemKey.Length;
				// Both '/' and '\' count as separators, and the search starts after "D1/". For
				// "D1/0001_FFE\ROU\D1/0001_FFA_FFD", n is 11 and strObject is "0001_FFE".
				string strObject = m_strItemKey.Substring(3, n - 3);
				// Gets the output name
				n = m_strItemKey.Replace('/', '\\').IndexOf("\\ROU\\");
				// This is everything after the first "\ROU\". In the example above it is
				// "D1/0001_FFA_FFD".
				string strOutputName = m_strItemKey.Substring(n + 5);

				// Try to find the Gateway Object in the old Gateway
				m_oOldGwObject = (GwObject)oGwDevices.GetOldGatewayObject(strObject);
				if (m_oOldGwObject != null)
				{
					// Get the new Gateway object which contains the new info point
					string strNewOutputName;
					// The output name is split at the first underscore that ends a known device
					// user name of the old object. The remainder is the output name to look up in
					// the new profile.
					GwDevice oGwDevice = Utility.GetDeviceFromObjectItem(m_oOldGwObject, strOutputName, out strNewOutputName);
					// The first new application object whose profile has the output wins. That
					// object becomes the new Gateway object.
					if (oGwDevice != null)
					foreach (AppObject oAppObject in oGwDevice.NewAppObjects)
					{
						m_oOutput = oAppObject.Profile.FindOutput(strNewOutputName);
						if (m_oOutput != null)
						{
							m_oNewGwObject = (GwObject) oAppObject;
							break;
						}
					}
					// The node is removed from the XML document and m_oXmlNode is left null.
					if (m_oOutput == null)
						// The old info point no longer exists in the new system...
						// This can be the case if the standard aplication profile has
						// been updated in the new Gateway release
						DeleteXmlNode();
				}
				else
				{	
					// Try to find the Application Object in the new Gateway
					foreach (AppObject oAppObject in oAppObjects)
					{
						// This branch only runs when the old Gateway has no such object. The key
						// is then matched against objects that already exist in the new Gateway.
						if (oAppObject.GlobalKey == strObject)
						{
							m_oAppObject = oAppObject;
							// This keeps the rest of the key after "D1/" and the object key
							// unchanged, so ItemKey can rebuild it around the same GlobalKey.
							m_strOutputName = m_strItemKey.Substring(3 + strObject.Length);
							break;
						}
					}
				}
			}
			#endregion

			#region Check for Trends
			// Check if the info is linked to a trend
			if (m_strItemKey.StartsWith("TR"))
			{
				// Get the trend
				m_oTrend = oTrendsManager.GetTrendByKey(m_strItemKey);
			}
			#endregion

			#region Check for Events
			// Check if the info is linked to an event
			if (m_strItemKey.StartsWith("E"))
			{
				// Only "E" followed by digits is an event link. For example, "E12" qualifies and
				// "EX1" does not.
				bool isNumber = true;
				string number = m_strItemKey.Substring(1);
				
				foreach (char c in number.ToCharArray())
				{
					if ( !Char.IsDigit(c) )
					{
						isNumber = false;
						break;
					}
				}

				if ( isNumber )
				{
					// It's an eventlink
					Int32 eventNumber = Int32.Parse( number );
					// zero based index
					eventNumber--;
					// Get the event
					m_oEvent = oEventsManager.GetEvent( eventNumber );
				}
			}
			#endregion
		}

		/// <summary>
		/// Gets the internal trend if the info point is linked to an internal trend
		/// </summary>
		internal Trend LinkedTrend
		{
			get { return m_oTrend; }
		}

        /// <summary>
        /// Gets the internal event if the info point is linked to an internal event
        /// </summary>
        internal Event LinkedEvent
        {
            get { return m_oEvent; }
        }

        /// <summary>
        /// Checks if the info point is linked to an event
        /// </summary>
        public Boolean IsLinkedToEvent
        {
            get { return (m_oEvent != null); }
        }

		/// <summary>
		/// Checks if the info point is linked to a trend
		/// </summary>
		public bool IsLinkedToTrend
		{
			get { return (m_oTrend != null); }
		}

		/// <summary>
		/// Checks if the info point is linked to a Gateway Object output
		/// </summary>
		public bool IsLinkedToGwObjectOutput
		{
			get { return (m_oOldGwObject != null); }
		}

		/// <summary>
		/// Checks if the info point is linked to an Application Object
		/// </summary>
		public bool IsLinkedToAppObjectOutput
		{
			get { return (m_oAppObject != null); }
		}

		/// <summary>
		/// Gets the new info point key
		/// </summary>
		public string ItemKey
		{
			get
			{
				int trendIndex = 0;

				// The order matters here. A Gateway output link takes precedence over the other
				// link kinds, and an unmatched key is returned unchanged.
				if (IsLinkedToGwObjectOutput)
					// An info point from the old Gateway converted in the new Gateway
					return "D1/" + m_oNewGwObject.GlobalKey + "\\ROU\\" + m_oOutput.Name;
				else if (IsLinkedToAppObjectOutput)
					// An info point from an object created in the new Gateway
					return "D1/" + m_oAppObject.GlobalKey + m_strOutputName;
                else if (IsLinkedToTrend)
                {
                    // An info point linked tot a trend. We must adjust the key
                    // of the trend because of the sorting of the trends
                    String suffix = "";
                    // Anything from the first backslash onward is kept. "TR4\X" becomes "TR" plus
                    // the trend's new position plus "\X".
                    int suffixpos = m_strItemKey.IndexOf("\\");
                    if (suffixpos != -1)
                    {
                        suffix = m_strItemKey.Substring(suffixpos);
                    }

                    // Trend indexes are zero-based and keys are one-based, so index 0 gives "TR1".
                    // The index is the trend's position after sorting, not the number parsed from
                    // the old key.
                    trendIndex = this.LinkedTrend.Index + 1;
                    return "TR" + trendIndex.ToString() + suffix;
                }
                else if (IsLinkedToEvent)
                {
                    // An info point from an event
                    // We must adjust the key of the event because of the sorting of the events
                    trendIndex = this.LinkedEvent.Index + 1;
                    // As with trends, event index 4 becomes "E5".
                    return "E" + trendIndex.ToString();
                }
				else
					// Other info point which could not be converted 
					// such as a local Network task output
					return m_strItemKey;
			}
		}

		/// <summary>
		/// True in case the info point has been deleted
		/// </summary>
		public bool Deleted
		{
			get { return m_bDeleted; }
		}

		/// <summary>
		/// Changes the .webvus XML file to reflect the new Gateway infopoints
		/// </summary>
		internal void UpdateXmlNode()
		{
			// Modifies the info point key
			m_oXmlNode.Attributes["AMKey"].Value = ItemKey;
			// Modifies the event index if there is a linked event
			if (IsLinkedToEvent)
			{
				// The Key attribute uses the zero-based index, unlike AMKey. Event index 4 gives
				// Key "EV4" but AMKey "E5".
				int iIndex = LinkedEvent.Index;
				String key = "EV" + iIndex.ToString();
				m_oXmlNode.Attributes["Key"].Value = key;
			}
		}

		/// <summary>
		/// Deletes the object in the .webvus XML file
		/// </summary>
		internal void DeleteXmlNode()
		{
			m_bDeleted = true;
			// After this call the info point no longer owns an XML node.
			m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
			m_oXmlNode = null;
		}

		public override string ToString()
		{
			return m_strItemKey;
		}

		#region Private members
		System.Xml.XmlNode m_oXmlNode = null;		// Contains the XML of the info point
		GwObject m_oOldGwObject = null;				// The old Gateway object linked to the infopoint
		GwObject m_oNewGwObject = null;				// The new Gateway object linked to the infopoint
		AppObject m_oAppObject = null;				// An application object as converted from old Gateway in the new Gateway
		ObjectItem m_oOutput = null;				// The Gateway object output linked to the info point
		string m_strItemKey = null;					// Eg: D1/0001_FFE\ROU\D1/0001_FFA_FFD
		bool m_bDeleted = false;					// True in case the info point has been deleted
		Trend m_oTrend = null;						// The trend linked to this infopoint
		Event m_oEvent = null;					    // The event linked to this infopoint
		string m_strOutputName = null;				// Eg: "_FFA_FFD"
		#endregion
	}
}
