/*
 * Parses the "O_PLC_ID" special object for versions 0.0.0 up to any 5.x. The header and object key
 * give the description, position and execution-order weight, and the Environment value inside
 * PLC_Extensions picks the PLC type. The object is first created through IDeviceAppsBuilder and
 * then updated with the element's XML, because the update needs the handle the creation returns.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using Utilities = JALBERIO.Common.Utilities;
using Objects = JALBERIO.Common.Objects;
using Drawing = JALBERIO.Utilities.Drawing;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;

namespace JALBERIO.FX.Applications.Data
{
	public class PLCParserV5 : ISpecialObjectParser
	{
		#region ISpecialObjectParser Members

		public string ObjectSoftwareID
		{
			get
			{
				return "O_PLC_ID";
			}
		}

		public System.Version FromVersion
		{
			get
			{
				return new Version(0, 0, 0);
			}
		}

		public System.Version ToVersion
		{
			get
			{
				return new Version(5, int.MaxValue, int.MaxValue);
			}
		}
		
		public IHandle<IApplicationElement> Parse(IHandle<IContainerElement> oHandleContainer, string strObjectKey, XPathNavigator oXPathNavigator, IDeviceAppsBuilder oDeviceAppsBuilder)
		{
			string strObjectDescriptionKey;
			Drawing.GraphicPoint oObjectPosition;
			DeviceAppsParserV5.ParseAppObjectHeader(oXPathNavigator, out strObjectDescriptionKey, out oObjectPosition);

			int nExecOrderWeight = DeviceAppsParserV5.GetAppObjectExecOrderWeightFromKey(strObjectKey);

			XPathNavigator x3plusPLC = oXPathNavigator.SelectSingleNode("PLC_Extensions");
			
			string strEnvironment		= Utility.GetXmlElementValue(x3plusPLC, "Environment");

			//Creating PLC Object
			Objects.ePLCType ePlcType = pGetPLCType(strEnvironment);

			IHandle<IApplicationElement> oHandleAppElement = oDeviceAppsBuilder.AddPLCObject(oHandleContainer, nExecOrderWeight, ePlcType, strObjectKey, strObjectDescriptionKey, oObjectPosition);

			//Updating PLC object
			XmlNode xmlPLC = Utility.BuildXmlNodeFromXmlStream(oXPathNavigator.OuterXml);
			oDeviceAppsBuilder.UpdatePLCObject(oHandleAppElement, xmlPLC);

			return oHandleAppElement;
		}

		#endregion

		#region Helper Methods

		/// <summary>
		/// Maps "1", "2" and "3" to ladder, IL and FSM. Any other value, including null, gives
		/// PLC_NONE.
		/// </summary>
		private Objects.ePLCType pGetPLCType(string strPLCType)
		{
			switch (strPLCType)
			{
				case "1":
					return Objects.ePLCType.PLC_Ladder;
				case "2":
					return Objects.ePLCType.PLC_IL;
				case "3":
					return Objects.ePLCType.PLC_FSM;
				default:
					return Objects.ePLCType.PLC_NONE;
			}
		}

		#endregion
	}
}
