/*
 * Turns one converted gateway device into an XML element tree. A GwDev element holds GwPoints;
 * each GwPoint holds GwAtts; each bound GwAtt holds GwBinds, with one GwBind per binding
 * direction. BuildGwDeviceXmlNode walks the device's points and their attributes in list order and
 * writes protocol-specific values, with separate branches for "N2Open" and "Sys91" device types
 * and nothing extra for any other type. Write commands and the master device class come from
 * ConvGlobals.GatewayDBase, and pGetGwObjectID links each attribute to the position of a matching
 * application object. The element is created by the given document but is not inserted into it, so
 * the caller must attach it.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Devices.Gateway;

namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
	internal static class ConvXmlBuilder
	{
		/// <summary>
		/// The master device name and firmware version are passed through to every database lookup
		/// below, so one call yields class and command data for a single master device.
		/// </summary>
		internal static XmlNode BuildGwDeviceXmlNode(
			ConvGwDevice oGwDevice,
			XmlDocument oXmlDoc,
			string strMasterDeviceName,
			string strMasterDeviceFwVer)
		{
			ConvXmlUtility oXmlUtility = new ConvXmlUtility(oXmlDoc);

			XmlNode oXmlGwPoints = null;
			XmlNode oXmlGwPoint = null;
			XmlNode oXmlGwAtts = null;
			XmlNode oXmlGwAtt = null;
			XmlNode oXmlGwBinds = null;
			XmlNode oXmlGwBind = null;
			string strGwObjName = null;
			int nGwObjID;

			// Looked up once before the loops, and used only by the N2Open attribute-binding
			// branch to filter the supported write commands.
			string strMasterDeviceClass = ConvGlobals.GatewayDBase.GetMasterDeviceClass(strMasterDeviceName, strMasterDeviceFwVer);
			XmlNode oXmlGwDev = oXmlDoc.CreateElement("GwDev");
			oXmlUtility.AppendAttribute(oXmlGwDev, "Name", oGwDevice.UserName);
			oXmlUtility.AppendAttribute(oXmlGwDev, "Protocol", oGwDevice.Type);
			oXmlUtility.AppendAttribute(oXmlGwDev, "Address", oGwDevice.Address.ToString());
			oXmlUtility.AppendAttribute(oXmlGwDev, "Type", oGwDevice.SubType);
            oXmlUtility.AppendAttribute(oXmlGwDev, "Key", oGwDevice.Key);

			// With a null or empty point list, the GwDev element just built is returned
			// and no GwPoints child is written.
			if (oGwDevice.GwPoints == null)
			{
				return oXmlGwDev;
			}

			if (oGwDevice.GwPoints.Count == 0)
			{
				return oXmlGwDev;
			}

			oXmlGwPoints = oXmlUtility.AppendNode(oXmlGwDev, "GwPoints");

			foreach (IConvGwPoint oGwPoint in oGwDevice.GwPoints)
			{
				// Each point gets a GwPoint element even when it has no attributes; for those
				// points only the GwAtts level is skipped.
				oXmlGwPoint = oXmlUtility.AppendNode(oXmlGwPoints, "GwPoint");
				oXmlUtility.AppendAttribute(oXmlGwPoint, "Name", oGwPoint.ShortName);
				oXmlUtility.AppendAttribute(oXmlGwPoint, "Description", oGwPoint.Description);

				// The point's own device type picks the numbering. N2Open stores TypeID as Region
				// and ID as ItemNum, and adds Selected only when the point is enabled; Sys91
				// stores TypeID as ItemNum.
				switch (oGwPoint.Device.Type)
				{
					case "N2Open":
						oXmlUtility.AppendAttribute(oXmlGwPoint, "Region", oGwPoint.TypeID);
						oXmlUtility.AppendAttribute(oXmlGwPoint, "ItemNum", oGwPoint.ID);
						if (oGwPoint.Enabled)
						{
							oXmlUtility.AppendAttribute(oXmlGwPoint, "Selected", "1");
						}
						break;

					case "Sys91":
						oXmlUtility.AppendAttribute(oXmlGwPoint, "ItemNum", oGwPoint.TypeID);
						break;

					default:
						break;
				}

				if (oGwPoint.Attributes.Count == 0)
				{
					continue;
				}

				// GwAtts is appended before the attributes are filtered, so a point whose
				// attributes are all skipped below still gets an empty GwAtts element.
				oXmlGwAtts = oXmlUtility.AppendNode(oXmlGwPoint, "GwAtts");

				foreach (IConvGwAttribute oGwAttrib in oGwPoint.Attributes)
				{
					// For N2Open, an attribute with point TypeID "5" and attribute number "1" that
					// is bound as input produces no GwAtt element at all.
					if (oGwDevice.Type == "N2Open" && oGwAttrib.GwPoint.TypeID == "5" && oGwAttrib.AttributeNumber == "1" && oGwAttrib.BindAsInput)
					{
						continue;
					}

					// Reset for each attribute so that, for device types other than N2Open and
					// Sys91, a name left over from the previous attribute is not used in the
					// object ID lookup.
					strGwObjName = null;

					oXmlGwAtt = oXmlUtility.AppendNode(oXmlGwAtts, "GwAtt");

	                switch (oGwPoint.Device.Type)
	                {
		                case "N2Open":
       						strGwObjName = oGwAttrib.ShortName;
				    		oXmlUtility.AppendAttribute(oXmlGwAtt, "Name", strGwObjName);
    						break;

		                case "Sys91":
    						// Sys91 names join the point and attribute names, so point "AHU1" and
    						// attribute "TEMP" give "AHU1_TEMP". This composed name is also the
    						// key for the application-object lookup.
    						strGwObjName = oGwPoint.ShortName + "_" + oGwAttrib.ShortName;
				    		oXmlUtility.AppendAttribute(oXmlGwAtt, "Name", strGwObjName);
    						break;

		                default:
    						break;
	                }

					// With no application objects the ID is written as -1. With some objects but
					// no match, pGetGwObjectID returns -1 and GwObjID is left out entirely.
					if (oGwAttrib.GwPoint.Device.NewAppObjects.Count == 0)
					{
						oXmlUtility.AppendAttribute(oXmlGwAtt, "GwObjID", "-1");
					}
					else
					{
						nGwObjID = pGetGwObjectID(oGwAttrib, strGwObjName);
						if (nGwObjID != -1)
						{
							oXmlUtility.AppendAttribute(oXmlGwAtt, "GwObjID", nGwObjID.ToString());
						}
					}

					oXmlUtility.AppendAttribute(oXmlGwAtt, "ID", oGwAttrib.AttributeNumber);

					if (oGwAttrib.Enabled)
					{
						oXmlUtility.AppendAttribute(oXmlGwAtt, "Selected", "1");
					}

					// GwBinds is added whenever the attribute is bound, even if none of the three
					// flags below is set. Each set flag adds its own GwBind, in the order IN, OUT,
					// ATT.
					if (oGwAttrib.IsBound)
					{
						oXmlGwBinds = oXmlUtility.AppendNode(oXmlGwAtt, "GwBinds");
						if (oGwAttrib.BindAsInput)
						{
							oXmlGwBind = oXmlUtility.AppendNode(oXmlGwBinds, "GwBind");
							oXmlUtility.AppendAttribute(oXmlGwBind, "BindType", eBindingType.IN.ToString());
							if (oGwDevice.Type == "N2Open")
							{
								// N2Open input bindings take the database's default write command
								// for this point type and attribute number on the given master
								// device.
								string strWriteCmd =
									ConvGlobals.GatewayDBase.GetDefaultWriteCommand(oGwAttrib.GwPoint.TypeID, 
																					oGwAttrib.AttributeNumber,
																					strMasterDeviceName,
																					strMasterDeviceFwVer);
								oXmlUtility.AppendAttribute(oXmlGwBind, "ProtocolCommand", strWriteCmd);
							}
							else
							{
								int nAttribID = 0;
								oXmlUtility.AppendAttribute(oXmlGwBind, "ProtocolCommand", nAttribID.ToString());
							}
							oXmlUtility.AppendAttribute(oXmlGwBind, "Mode", oGwAttrib.Mode.ToString());
						}

						if (oGwAttrib.BindAsOutput)
						{
							oXmlGwBind = oXmlUtility.AppendNode(oXmlGwBinds, "GwBind");
							oXmlUtility.AppendAttribute(oXmlGwBind, "BindType", eBindingType.OUT.ToString());
							// Output bindings use protocol command 2 for every device type.
							int nOutputRead = 2;
							oXmlUtility.AppendAttribute(oXmlGwBind, "ProtocolCommand", nOutputRead.ToString());
							oXmlUtility.AppendAttribute(oXmlGwBind, "Mode", oGwAttrib.Mode.ToString());
						}

						if (oGwAttrib.BindAsAttribute)
						{
							oXmlGwBind = oXmlUtility.AppendNode(oXmlGwBinds, "GwBind");
							oXmlUtility.AppendAttribute(oXmlGwBind, "BindType", eBindingType.ATT.ToString());
							// Attribute bindings always write Mode 0 rather than the attribute's
							// own Mode, and use DefaultValue "0" when the attribute has no value.
							oXmlUtility.AppendAttribute(oXmlGwBind, "Mode", "0");
							string strDefaultValue = oGwAttrib.HasValue ? oGwAttrib.Value : "0";
							oXmlUtility.AppendAttribute(oXmlGwBind, "DefaultValue", strDefaultValue);

							if (oGwDevice.Type == "N2Open")
							{
								IN2ProtocolCommand oWriteDefCmd = null;

								IEnumerable<IN2CmdExtendedInfo> arrWriteCommands = 
									ConvGlobals.GatewayDBase.GetSupportedWriteCommands(oGwAttrib.GwPoint.TypeID, 
																					   oGwAttrib.AttributeNumber);

								// The first supported command with ID 0 or 3 wins, so the order
								// returned by the database decides the result when both exist. If
								// none qualifies, ProtocolCommand is 0, as for the other devices.
								foreach (IN2CmdExtendedInfo extended in arrWriteCommands)
								{
									if (extended.IsMasterDeviceClassSupported(strMasterDeviceClass))
									{
										if (extended.N2Cmd.ID == 0 || 
                                            extended.N2Cmd.ID == 3)
										{
											oWriteDefCmd = extended.N2Cmd;
											break;
										}
									}
								}

								// Only stops debug builds; release builds carry on and write the
								// fallback below.
								System.Diagnostics.Debug.Assert(oWriteDefCmd != null, 
									"XmlBuilder.BuildDeviceXmlStream() - Can't find an available write command");

								oXmlUtility.AppendAttribute(oXmlGwBind, "ProtocolCommand", (oWriteDefCmd != null ? oWriteDefCmd.ID : 0).ToString());
							}
							else
							{
								int nIDPropChanged = 0;
								oXmlUtility.AppendAttribute(oXmlGwBind, "ProtocolCommand", nIDPropChanged.ToString());
							}
						}
					}
				}
			}
			return oXmlGwDev;
		}

		/// <summary>
		/// Returns the 1-based position of the first application object on the attribute's device
		/// whose profile has an input, output or attribute with the given name, or -1 when none
		/// does. Positions count every object, including those without a profile: with objects [A
		/// (no profile), B (input "X")], looking up "X" returns 2.
		/// </summary>
		private static int pGetGwObjectID(IConvGwAttribute oGwAttrib, string strAttribName)
		{
			int nPos = 0;

			foreach (ConvAppObject oAppObject in oGwAttrib.GwPoint.Device.NewAppObjects)
			{
				nPos++;
				if (oAppObject.Profile == null)
				{
					continue;
				}

				if (oAppObject.Profile.FindInput(strAttribName) != null)
				{
					return nPos;
				}

				if (oAppObject.Profile.FindOutput(strAttribName) != null)
				{
					return nPos;
				}
				
				if (oAppObject.Profile.FindAttrib(strAttribName) != null)
				{
					return nPos;
				}
			}

			return -1;
		}
	}
}
