using System.Xml;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.Common.Macro;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Reader for one special device object, matched by its software identifier. The registry picks
	/// it only for file versions between FromVersion and ToVersion, both ends inclusive.
	/// </summary>
	public class XtXpParserV5 : ISpecialObjectParser
	{
		/// <summary>
		/// Gets the object software identifier by which the current instance is associated with.
		/// </summary>
		/// <value></value>
		public string ObjectSoftwareID
		{
			get
			{
				return "O_XT9100_ID";
			}
		}

		/// <summary>
		/// Gets the version no from which the parser implementation was made valid.
		/// </summary>
		/// <value></value>
		public System.Version FromVersion
		{
			get
			{
				return new System.Version(0, 0, 0);
			}
		}

		/// <summary>
		/// Gets the version no to which the parser implementation still remains valid.
		/// </summary>
		/// <value></value>
		public System.Version ToVersion
		{
			get
			{
				// Upper bound 5.MaxValue.MaxValue covers every 5.x.y version, so no 6.0 file falls
				// into this reader's range.
				return new System.Version(5, int.MaxValue, int.MaxValue);
			}
		}

		/// <summary>
		/// Parses the specified x path navigator.
		/// </summary>
		/// <param name="oHandleContainer">The handle of the container into which the object is added.</param>
		/// <param name="strObjectKey">The key of the object.</param>
		/// <param name="oXPathNavigator">The x path navigator.</param>
		/// <param name="oDeviceAppsBuilder">An object who implements <see cref="IDeviceAppsBuilder"/></param>
		/// <returns>Returns an object of which type implement <see cref="IHandle&lt;IApplicationElement&gt;"/> which represents the added object.</returns>
		public IHandle<IApplicationElement> Parse(
			IHandle<IContainerElement> oHandleContainer,
			string strObjectKey,
			System.Xml.XPath.XPathNavigator oXPathNavigator,
			IDeviceAppsBuilder @oDeviceAppsBuilder)
		{
			#region read app object header infomation
			//-- Basic Info.
			string strDescription;
			GraphicPoint oPosition;
			// Description and position come from the shared header reader, which keeps this object
			// laid out like an ordinary application object.
			DeviceAppsParserV5.ParseAppObjectHeader(oXPathNavigator, out strDescription, out oPosition);
			#endregion

			//-- Obtain exec-order weight.
			int nExecOrderWeight = DeviceAppsParserV5.GetAppObjectExecOrderWeightFromKey(strObjectKey);

			//-- Add object into container.
			IHandle<IApplicationElement> oHandleApp = oDeviceAppsBuilder.AddAppObject(oHandleContainer,
																				nExecOrderWeight,
																				this.ObjectSoftwareID,
																				strObjectKey,
																				strDescription,
																				oPosition);
            // After the generic object is added, its whole XML, element included, is rebuilt as a
            // node and handed back to the builder, so the builder sees every child element and not
            // only the header fields read above.
            XmlNode oXmlNodeObj = Utility.BuildXmlNodeFromXmlStream(oXPathNavigator.OuterXml);
            oDeviceAppsBuilder.UpdateXtXpObject(oHandleApp, oXmlNodeObj);
			return oHandleApp;
		}
	}
}
