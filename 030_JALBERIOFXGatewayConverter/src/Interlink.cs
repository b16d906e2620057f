/*
 * Reads one interlink element (a source and a target, each with a type, an object index and a
 * sub-index) and resolves both indexes into AppObjects. For Gateway objects it also looks up the
 * output or input name in the object's profile, which is used only for display. Callers can swap
 * the objects or sub-indexes through the setters, then call ModifyXmlNode once to either drop the
 * element or rewrite it from the current state. Any Continuations content is kept as raw inner XML
 * and copied back unchanged.
 */
using System;

namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// Represents an interlink
	/// </summary>
	internal class Interlink
	{
		#region Private members
		string m_strSourceItem;
		string m_strTargetItem;
		private string m_strSourceType;
		private string m_strTargetType;
		private int m_nSourceSubIndex;
		private int m_nTargetSubIndex;
		AppObject m_oSourceAppObject;
		AppObject m_oTargetAppObject;
		bool m_bIsRemoved;
		System.Xml.XmlNode m_oXmlNode;
		/// <summary>
		/// Stays null when the element has no Continuations child, so ModifyXmlNode then writes
		/// none.
		/// </summary>
		string m_strContinuationsXmlStream = null;
		#endregion

		// Constructor
		internal Interlink(System.Xml.XmlNode oXmlNode, AppObjects oAppObjects)
		{
			m_oXmlNode = oXmlNode;
			m_strSourceType = oXmlNode.SelectSingleNode("Source/Type").InnerText;
			// Index is a position in oAppObjects. A missing child element makes InnerText throw a
			// NullReferenceException, and non-numeric text makes int.Parse throw.
			int nSourceAppObjectIndex = int.Parse(oXmlNode.SelectSingleNode("Source/Index").InnerText);
			m_nSourceSubIndex = int.Parse(oXmlNode.SelectSingleNode("Source/SubIndex").InnerText);
			m_strTargetType = oXmlNode.SelectSingleNode("Target/Type").InnerText;
			int nTargetAppObjectIndex = int.Parse(oXmlNode.SelectSingleNode("Target/Index").InnerText);
			m_nTargetSubIndex = int.Parse(oXmlNode.SelectSingleNode("Target/SubIndex").InnerText);
			System.Xml.XmlNode oXmlNodeContinuations = oXmlNode.SelectSingleNode("Continuations");
			if (oXmlNodeContinuations != null)
			{
				m_strContinuationsXmlStream = oXmlNodeContinuations.InnerXml;
			}
			m_oSourceAppObject = oAppObjects[nSourceAppObjectIndex];
			m_oTargetAppObject = oAppObjects[nTargetAppObjectIndex];
			// Item names are resolved only for Gateway objects; for other objects they stay null
			// and ToString leaves out the backslash suffix.
			if (m_oSourceAppObject.IsGateway)
			{
				m_strSourceItem = m_oSourceAppObject.Profile.GetOutputName(m_nSourceSubIndex);
			}
			if (m_oTargetAppObject.IsGateway)
			{
				m_strTargetItem = m_oTargetAppObject.Profile.GetInputName(m_nTargetSubIndex);
			}
		}

		/// <summary>
		/// Determines whether the interlink needs to be moved to Network_1 Gateway folder
		/// </summary>
		internal bool ToBeMoved
		{
			get
			{
				return (m_oSourceAppObject.IsGateway || m_oTargetAppObject.IsGateway);
			}
		}

		internal AppObject SourceObject
		{
			get{ return m_oSourceAppObject; }
			set{ m_oSourceAppObject = value; }
		}

		internal AppObject TargetObject
		{
			get { return m_oTargetAppObject; }
			set { m_oTargetAppObject = value; }
		}

		internal string SourceItem
		{
			get { return m_strSourceItem; }
		}

		internal string TargetItem
		{
			get	{ return m_strTargetItem; }
		}

		internal bool IsRemoved
		{
			get { return m_bIsRemoved; }
		}

		internal void SetRemoved()
		{
			m_bIsRemoved = true;
		}

		internal int TargetSubIndex
		{
			get { return m_nTargetSubIndex; }
			set { m_nTargetSubIndex = value; }
		}

		internal int SourceSubIndex
		{
			get { return m_nSourceSubIndex; }
			set { m_nSourceSubIndex = value; }
		}

		internal void ModifyXmlNode()
		{
			XmlUtility oXmlUtility = new XmlUtility(m_oXmlNode.OwnerDocument);
			// Captured before any RemoveChild call, because the removed node's ParentNode is null
			// afterwards and the rebuilt item is appended to this parent.
			System.Xml.XmlNode oXmlNodeInterlinks = m_oXmlNode.ParentNode;
			if (IsRemoved)
			{
				// Just remove the interlink from the XML document
				m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
			}
			else
			{
				// The rebuilt Item is appended at the end of the parent, so a kept interlink moves
				// after any siblings that have not been rewritten yet.
				m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
				System.Xml.XmlNode oXmlNodeObject = oXmlUtility.AppendNode(oXmlNodeInterlinks, "Item");
				System.Xml.XmlNode oXmlNodeSource = oXmlUtility.AppendNode(oXmlNodeObject, "Source");
				oXmlUtility.AppendValueNode(oXmlNodeSource, "Type", m_strSourceType);
				// Written from the AppObject's current Index, not the parsed value, so a replaced
				// object or a renumbered object list is reflected in the output.
				oXmlUtility.AppendValueNode(oXmlNodeSource, "Index", m_oSourceAppObject.Index.ToString());
				oXmlUtility.AppendValueNode(oXmlNodeSource, "SubIndex", m_nSourceSubIndex.ToString());
				System.Xml.XmlNode oXmlNodeTarget = oXmlUtility.AppendNode(oXmlNodeObject, "Target");
				oXmlUtility.AppendValueNode(oXmlNodeTarget, "Type", m_strTargetType);
				oXmlUtility.AppendValueNode(oXmlNodeTarget, "Index", m_oTargetAppObject.Index.ToString());
				oXmlUtility.AppendValueNode(oXmlNodeTarget, "SubIndex", m_nTargetSubIndex.ToString());
				if (m_strContinuationsXmlStream != null)
				{
					System.Xml.XmlNode oXmlNodeContinuations = oXmlUtility.AppendNode(oXmlNodeObject, "Continuations");
					oXmlNodeContinuations.InnerXml = m_strContinuationsXmlStream;
				}
			}
		}

		public override string ToString()
		{
			System.Text.StringBuilder oSbBuilder = new System.Text.StringBuilder();
			// For example, a Gateway source "Obj1" with output "Out" and a non-Gateway target
			// "Obj2" give: from "Obj1\Out" to "Obj2".
			oSbBuilder.Append("from \"");
			oSbBuilder.Append(m_oSourceAppObject.UserName);
			if (m_strSourceItem != null)
			{
				oSbBuilder.Append("\\" + m_strSourceItem);
			}
			oSbBuilder.Append("\" to \"");
			oSbBuilder.Append(m_oTargetAppObject.UserName);
			if (m_strTargetItem != null)
			{
				oSbBuilder.Append("\\" + m_strTargetItem);
			}
			oSbBuilder.Append("\"");
			return oSbBuilder.ToString();
		}
	}
}
