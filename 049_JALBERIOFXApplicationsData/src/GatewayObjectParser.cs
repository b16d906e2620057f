/*
 * Two parsers for the "O_GATEWAY_ID" special object, each reading a device key and a gateway
 * object ID and passing them to IDeviceAppsBuilder.AddGatewayObject. GatewayObjectParserV5 covers
 * version 5.0.0 up to any 5.x; it reads child elements and takes the execution-order weight from
 * the object key. GatewayObjectParserV6 covers 6.0.0 and above; it reads XML attributes and takes
 * the weight from the object header.
 */
using System;
using System.Xml.XPath;
using Utilities = JALBERIO.Common.Utilities;
using Drawing = JALBERIO.Utilities.Drawing;
using JALBERIO.FX.Common.Drawing;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;

namespace JALBERIO.FX.Applications.Data
{
	public class GatewayObjectParserV5 : ISpecialObjectParser
	{
		#region ISpecialObjectParser Members

		public string ObjectSoftwareID
		{
			get
			{
				return "O_GATEWAY_ID";
			}
		}
		
		public System.Version FromVersion
		{
			get
			{
				return new Version(5, 0, 0);
			}
		}

		public System.Version ToVersion
		{
			get
			{
				// Using int.MaxValue for minor and build puts every 5.x version in range.
				return new Version(5, int.MaxValue, int.MaxValue);
			}
		}

		public IHandle<IApplicationElement> Parse(IHandle<IContainerElement> oHandleContainer, string strObjectKey, XPathNavigator oXPathNavigator, IDeviceAppsBuilder oDeviceAppsBuilder)
		{
			string strObjectDescriptionKey;
			Drawing.GraphicPoint oObjectPosition;
			DeviceAppsParserV5.ParseAppObjectHeader(oXPathNavigator, out strObjectDescriptionKey, out oObjectPosition);

			int nExecOrderWeight = DeviceAppsParserV5.GetAppObjectExecOrderWeightFromKey(strObjectKey);

			string strDeviceKey			= Utility.GetXmlElementValue(oXPathNavigator, "DevKey");
			string strGwObjID			= Utility.GetXmlElementValue(oXPathNavigator, "GwObjID");

			// Convert.ToInt32 throws FormatException unless GwObjID holds an integer, so a
			// malformed value stops the parse.
			IHandle<IApplicationElement> oHandleAppElement = oDeviceAppsBuilder.AddGatewayObject(oHandleContainer,
				nExecOrderWeight, strObjectKey, strObjectDescriptionKey, oObjectPosition, strDeviceKey,
				Convert.ToInt32(strGwObjID));

			return oHandleAppElement;
		}

		#endregion
	}

	public class GatewayObjectParserV6 : ISpecialObjectParser
	{
		#region ISpecialObjectParser Members

		public string ObjectSoftwareID
		{
			get
			{
				return "O_GATEWAY_ID";
			}
		}

		public Version FromVersion
		{
			get
			{
				return new Version(6, 0, 0);
			}
		}

		public Version ToVersion
		{
			get
			{
				return new Version(int.MaxValue, int.MaxValue, int.MaxValue);
			}
		}

		public IHandle<IApplicationElement> Parse(IHandle<IContainerElement> oHandleContainer, string strObjectKey, XPathNavigator oXPathNavigator, IDeviceAppsBuilder oDeviceAppsBuilder)
		{
			string strObjectDescriptionKey;
			Drawing.GraphicPoint oObjectPosition;
			int nExecOrderWeight;
			DeviceAppsParserV6.ParseAppObjectHeader(oXPathNavigator, out strObjectDescriptionKey, out nExecOrderWeight, out oObjectPosition);

			string strDeviceKey			= oXPathNavigator.GetAttribute("DevKey", "");
            // GetAttribute returns an empty string for a missing attribute, which Convert.ToInt32
            // rejects, so GwObjID must be present.
            string strGwObjID = oXPathNavigator.GetAttribute("GwObjID", "");

			IHandle<IApplicationElement> oHandleAppElement = oDeviceAppsBuilder.AddGatewayObject(oHandleContainer,
				nExecOrderWeight, strObjectKey, strObjectDescriptionKey, oObjectPosition, strDeviceKey,
				Convert.ToInt32(strGwObjID));

			return oHandleAppElement;
		}

		#endregion
	}
}
