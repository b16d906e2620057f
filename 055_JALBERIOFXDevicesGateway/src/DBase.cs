using System;
using System.IO;
using System.Xml;
using System.Reflection;
using System.Diagnostics;
using System.Collections.Generic;

namespace JALBERIO.FX.Devices.Gateway
{
   /// <summary>
   /// The class <c>DBase</c> gives access to a set of informations that are read by XML files. The XML files are stored
   /// in the same directory as the executable assembly.
   /// Note that DBase is a Singleton.
   /// </summary>
   public class DBase
   {
      #region Constructor(s)
      //! Restrict default constructor access to avoid instances outside the singleton....
      private DBase()
      {
         // All four documents are loaded eagerly, so a missing file or malformed XML in any one of
         // them makes the first GetInstance() call throw and leaves no instance behind.
         m_oXmlDocDX.Load(pGetFullFileName("DX-9100.xml"));
         m_oXmlDocTC.Load(pGetFullFileName("TC-9100.xml"));
         m_oXmlDocN2.Load(pGetFullFileName("N2Open.xml"));
         m_oXmlDocGwInfo.Load(pGetFullFileName("GatewayInfo.xml"));
      }
      #endregion

      #region Public interface
      #region Singleton interface
      /// <summary>
      /// Gets the unique instance of <c>DBase</c> which is created on first call.
      /// </summary>
      /// <returns>
      /// Returns an instance of <c>DBase</c> always
      /// </returns>
      public static DBase GetInstance()
      {
         if (ms_oInstance == null)
         {
            // The null check and the assignment are not synchronized, so two threads calling this
            // for the first time can each build an instance and load every file twice.
            ms_oInstance = new DBase();
         }
         return ms_oInstance;
      }

      /// <summary>
      /// The static <c>DBase::Unload</c> method unloads the <see cref="DBase"/> instance and
      /// actually releases the allocated XML resources.
      /// Note that it is crucial to call such method on application exit since <c>DBase</c>
      /// is a Singleton.
      /// </summary>
      public static void Unload()
      {
         // Calling Unload() when no instance exists first creates one, loading all four files only
         // to drop them again.
         GetInstance().pUnload();
         // A later GetInstance() builds a fresh instance and reloads the files from disk, so
         // callers must not keep a DBase reference across Unload().
         ms_oInstance = null;
      }
      #endregion

      /// <summary>
      /// Gets a first XML structure that stores the list of Gateway Sys91 device types ( DX-9100,  TC-9100) and their
      /// configuration parameters.
      /// </summary>
      public XmlNodeList GetSys91Modules(string strSubType)
      {
         XmlDocument oXmlDoc = pGetSys91XmlDoc(strSubType);
         return oXmlDoc.SelectNodes("Device/Modules/Module");
      }

      /// <summary>
      /// Gets a first XML structure that stores the list of Gateway Sys91 attributes.
      /// </summary>
      public XmlNodeList GetSys91Attributes(string strSubType, string strModuleAddress)
      {
         XmlDocument oXmlDoc = pGetSys91XmlDoc(strSubType);

         // The address is pasted into the XPath unescaped, so a value containing a double quote
         // breaks the query. If no module matches, oModule is null and the next line throws
         // NullReferenceException.
         XmlNode oModule = oXmlDoc.SelectSingleNode("Device/Modules/Module[@BaseAddress=\"" + strModuleAddress + "\"]");
         string strModuleTypeId = oModule.Attributes["TypeId"].Value;
         // Modules point to their type through TypeId, which matches the Id attribute (not ID) of
         // a ModuleType; the children of that type are the attributes.
         XmlNode oModuleType = oXmlDoc.SelectSingleNode("Device/ModuleTypes/ModuleType[@Id=\"" + strModuleTypeId + "\"]");
         // ChildNodes also returns comments and text nodes that sit inside the ModuleType, not
         // only Attribute elements.
         return oModuleType.ChildNodes;
      }

      /// <summary>
      /// Gets a second XML structure that stores information about the operational modes of Gateway Devices.
      /// This structure lets us know which kind of devices the Gateway is able to communicate with, the kind of devices
      /// the Gateway is able to emulate, default bindings, default bindings destination SNVT (Standard Network Variable Type).
      /// </summary>
      public XmlNodeList GetBindings(string strBindingID)
      {
         // An unknown binding ID yields a null node, and the next line throws.
         XmlNode oBinding = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Bindings/Binding[@ID=\"" + strBindingID + "\"]");
         return oBinding.SelectNodes("BindType");
      }

      /// <summary>
      /// Gets the default bindings in the XML structure.
      /// </summary>
      public IEnumerable<string> GetDefaultBindings(string strBindingID)
      {
         List<string> oDefBindsList = new List<string>();

         XmlNode oBinding = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Bindings/Binding[@ID=\"" + strBindingID + "\"]");
         // Default bindings driven by PRN (PLC Refresh Notification)?
         if(oBinding.Attributes["DefaultDrivenByPRN"] != null && oBinding.Attributes["DefaultDrivenByPRN"].Value == "1")
         {
            oDefBindsList.Add("PRN");
         }
         else
         {
            // ChildNodes here may include comment nodes, whose Attributes is null, so a comment
            // inside a Binding element makes this loop throw.
            foreach (XmlNode oBindType in oBinding.ChildNodes)
            {
               // Is the Bind Type marked as "Default"?
               if(oBindType.Attributes["Default"] != null && oBindType.Attributes["Default"].Value == "1")
               {
                  // Several BindTypes may be marked as default; they are all returned in document
                  // order, and the list is empty when none is marked.
                  oDefBindsList.Add(oBindType.Attributes["ID"].Value);
               }
            }
         }
         return oDefBindsList;
      }

      /// <summary>
      /// Gets a third XML structure that stores information about Gateway N2 devices, shortly known as N2Open.
      /// </summary>
      public XmlNodeList GetN2Attributes(string strRegionID)
      {
         XmlNode oRegion = m_oXmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
         return oRegion.SelectNodes("Attributes/Attribute");
      }

      /// <summary>
      /// Gets a fourth XML structure that stores informations about the list of supported Network Variable Types (SNVT),
      /// that are compatible with a given Gateway Attribute.
      /// This method return the desired list by consulting the Mappings/Mapping section in the XML file.
      /// </summary>
      /// <param name="strMappingID">The mapping ID passed as parameter.</param>
      public string GetSNVTType(string strMappingID)
      {
         XmlNode oMapping = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Mappings/Mapping[@ID=\"" + strMappingID + "\"]");
         // Debug.Assert is stripped from release builds, where a missing mapping surfaces as a
         // NullReferenceException on the next line.
         Debug.Assert(oMapping != null, "DBase.GetSNVTType() - MappingID \"" + strMappingID + "\" not found");
         return oMapping.Attributes["SNVTType"].Value;
      }

      /// <summary>
      /// Gets the SVNT compatible list.
      /// </summary>
      /// <param name="strMappingID">The mapping ID passed as parameter.</param>
      public string GetSNVTCompatibleList(string strMappingID)
      {
         XmlNode oMapping = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/Mappings/Mapping[@ID=\"" + strMappingID + "\"]");
         Debug.Assert(oMapping != null, "DBase.GetSNVTCompatibleList() - MappingID \"" + strMappingID + "\" not found");
         return oMapping.Attributes["SNVTCompatibilityList"].Value;
      }

      /// <summary>
      /// Gets the Firmware type of the Master Device.
      /// Note: this method is typically called to know the kind of WriteCommands that are supported for a given
      /// N2Open Attribute.
      /// </summary>
      /// <param name="strMasterDevName">Name of the Master Device.</param>
      /// <param name="strFwVer">Version of Firmware.</param>
      public string GetMasterDeviceFwType(string strMasterDevName, string strFwVer)
      {
         XmlNodeList oDevFwTypesList = m_oXmlDocGwInfo.SelectNodes("GatewayInfo/DevFwTypes/DevFwType");
         foreach (XmlNode oDevFwType in oDevFwTypesList)
         {
            // Entries are scanned in document order and the first DevFwType listing the device
            // wins, so the order of DevFwType elements in the XML matters.
            string strDevFwTypeId = oDevFwType.Attributes["ID"].Value;
            XmlNode oDevice = oDevFwType.SelectSingleNode("Device[@ID=\"" + strMasterDevName + "\"]");
            if(oDevice == null)
            {
               continue;
            }
            // Wildcard: handle case where only one type the Master Device type/name exists...
            if(oDevice.SelectSingleNode("FwVers/FwVer[@ID=\"*\"]") != null)
            {
               return strDevFwTypeId;
            }
            if(oDevice.SelectSingleNode("FwVers/FwVer[@ID=\"" + strFwVer + "\"]") != null)
            {
               return strDevFwTypeId;
            }
         }
         // Devices that don't require a Fw compatibility check return null..
         Debug.Assert(false, "DBase.GetMasterDeviceFwType() - Cannot find \"" + strMasterDevName + "\",\"" + strFwVer + "\"");
         // Null is also returned for devices that legitimately have no firmware check, and the
         // assert fires for them in debug builds.
         return null;
      }

      /// <summary>
      /// Gets the XML data dedicated to the N2 device Attributes.
      /// </summary>
      public XmlNodeList N2Cmds
      {
         get
         {
            // Each property evaluates the XPath again on every access, so hold on to the result
            // instead of reading it inside a loop.
            return (m_oXmlDocGwInfo.SelectNodes("GatewayInfo/N2Cmds/N2Cmd"));
         }
      }

      /// <summary>
      /// Get the XML data dedicated to the Read Modes.
      /// </summary>
      public XmlNodeList ReadModes
      {
         get
         {
            return (m_oXmlDocGwInfo.SelectNodes("GatewayInfo/ReadModes/ReadMode"));
         }
      }

      /// <summary>
      /// Get the XML data dedicated to the Write Modes.
      /// </summary>
      public XmlNodeList WriteModes
      {
         get
         {
            return (m_oXmlDocGwInfo.SelectNodes("GatewayInfo/WriteModes/WriteMode"));
         }
      }

      /// <summary>
      /// Gets the maximum number of inputs.
      /// </summary>
      public int InputLimit
      {
         get
         {
            XmlNode oGwConfig = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/GatewayConfig");
            // int.Parse throws FormatException for a non-numeric limit and NullReferenceException
            // if the attribute or GatewayConfig is absent.
            return int.Parse(oGwConfig.Attributes["InputLimit"].Value);
         }
      }

      /// <summary>
      /// Gets the maximum number of outputs.
      /// </summary>
      public int OutputLimit
      {
         get
         {
            XmlNode oGwConfig = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/GatewayConfig");
            return int.Parse(oGwConfig.Attributes["OutputLimit"].Value);
         }
      }

      /// <summary>
      /// Gets the maximum number of N2 attributes.
      /// </summary>
      public int AttributeLimit
      {
         get
         {
            XmlNode oGwConfig = m_oXmlDocGwInfo.SelectSingleNode("GatewayInfo/GatewayConfig");
            return int.Parse(oGwConfig.Attributes["AttributeLimit"].Value);
         }
      }

      /// <summary>
      /// Gets the offset for the given attribute.
      /// Warning: the offset returned by this function doesn't take account the base address
      /// that depends on the module instance
      /// </summary>
      /// <param name="strDeviceSubType">Container of Sys91 VendorX type (i.e.: "DX", "TC").</param>
      /// <param name="strModuleAddress">Concatenated short name from the Module.</param>
      /// <param name="strAttribShortName">Concatenated short name from the Attribute and its suffix.</param>
      public string GetSys91AttributeOffset(string strDeviceSubType, string strModuleAddress, string strAttribShortName)
      {
         // The returned offset is relative; add the module instance's BaseAddress to get the
         // absolute address.
         XmlNode oAttrib = pGetXmlNodeSys91Attribute(strDeviceSubType, strModuleAddress, strAttribShortName);
         return oAttrib.Attributes.GetNamedItem("Offset").Value;
      }

      /// <summary>
      /// Gets the address of the Sys91 module.
      /// </summary>
      public string GetSys91ModuleAddress(string strDeviceSubType, string strModuleShortName)
      {
         // Ampersands are removed before the lookup, so "A&B" is matched against a module whose
         // ShortName is "AB".
         strModuleShortName = strModuleShortName.Replace("&", "");
         XmlNode oModule = pGetXmlNodeSys91Module(strDeviceSubType, strModuleShortName);
         return oModule.Attributes["BaseAddress"].Value;
      }

      /// <summary>
      /// Gets the Sys91 module description.
      /// </summary>
      public string GetSys91ModuleDescription(string strDeviceSubType, string strModuleShortName)
      {
         strModuleShortName = strModuleShortName.Replace("&", "");
         XmlNode oModule = pGetXmlNodeSys91Module(strDeviceSubType, strModuleShortName);
         return oModule.Attributes["Description"].Value;
      }

      /// <summary>
      /// Gets the supported Write Commands for a given N2Attribute.
      /// </summary>
      /// <param name="strRegionID">Region ID.</param>
      /// <param name="strAttributeNumber">Attribute Number ID.</param>
      /// <returns>
      /// A list of N2CmdExtendedInfo.
      /// </returns>
      public List<N2CmdExtendedInfo> GetSupportedWriteCommands(string strRegionID, string strAttributeNumber)
      {
         List<N2CmdExtendedInfo> oList = new List<N2CmdExtendedInfo>();
         XmlNode oRegion = m_oXmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
         XmlNode oAttrib = oRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");
         XmlNodeList oWriteCmds = oAttrib.SelectNodes("WriteCmds/WriteCmd");
         foreach (XmlNode oWriteCmd in oWriteCmds)
         {
            string strN2CmdID = oWriteCmd.Attributes["ID"].Value;
            // Each command ID must exist in N2Commands; the handling of an unknown ID depends on
            // GetItem.
            N2Command oN2Cmd = N2Commands.GetInstance().GetItem(strN2CmdID);
            N2CmdExtendedInfo oN2CmdInfo = new N2CmdExtendedInfo(oN2Cmd);
            oList.Add(oN2CmdInfo);
            // Need to check "DevFwTypeDipendent" attribute? Is it a device dependent Write Cmd?
            if(oWriteCmd.Attributes["DevFwTypeDipendent"] != null)
            {
               XmlNodeList oDevFwTypesList = oWriteCmd.SelectNodes("DevFwTypes/DevFwType");
               foreach (XmlNode oDevType in oDevFwTypesList)
               {
                  oN2CmdInfo.AddDevFwTypeDipendency(oDevType.Attributes["ID"].Value);
               }
            }
            // Default Write Cmd?
            if(oWriteCmds.Count == 1)
            {
               // One choice only...
               oN2CmdInfo.IsDefault = true;
            }
            else if(oWriteCmd.Attributes["Default"] != null)
            {
               oN2CmdInfo.IsDefault = true;
            }
         }
         return oList;
      }

      /// <summary>
      /// Gets the supported Write Commands for a given Input Binding.
      /// By default the write command is driven by the mapping ID and the SNVT type.
      /// </summary>
      /// <param name="oBinding">The Binding used to determine the supported Write Commands.</param>
      /// <returns>
      /// A list of N2CmdExtendedInfo.
      /// </returns>
      public List<N2CmdExtendedInfo> GetSupportedWriteCommands(GwAttributeBinding oBinding)
      {
         List<N2CmdExtendedInfo> oList = new List<N2CmdExtendedInfo>();
         // Only N2Open devices have Region and AttributeNumber values that make sense for the N2
         // database lookup below.
         Debug.Assert(oBinding.GwAttribute.GwPoint.GwDevice.DeviceTypeEnum == DeviceTypes.N2Open, "DBase.GetSupportedN2CmdForInputBinding() - This method is valid only for N2Open Gateway Devices");
         Debug.Assert(oBinding.BindTypeEnum != BindingTypes.Output, "DBase.GetSupportedWriteCommands() - Binding passed as parameter is an \"Output\"");
         string strRegionID = oBinding.GwAttribute.GwPoint.Region;
         string strAttributeNumber = oBinding.GwAttribute.AttributeNumber;
         return GetSupportedWriteCommands(strRegionID, strAttributeNumber);
      }

      /// <summary>
      /// Gets the default suggested write command for N2Open writable attributes
      /// </summary>
      /// <param name="strRegionID">Concatenated short name for the Region.</param>
      /// <param name="strAttributeNumber">Concatenated short name for the attribute number.</param>
      /// <param name="strMasterDeviceName">Name of the Master Device.</param>
      /// <param name="MasterDeviceFwVersion">Version of Firmware.</param>
      public string GetDefaultWriteCommand(string strRegionID, string strAttributeNumber, string strMasterDeviceName, string MasterDeviceFwVersion)
      {
         // Use a private list to store "default" WriteCmd.
         // Allow List.Count == 1 in case we couldn't find the "default" WriteCmd in XML.
         // Default WriteCmd will be deduced by the "One choice only" strategy
         List<string> oWriteCmds = new List<string>();
         // A null firmware type makes the XPath below compare the ID against an empty string, so
         // firmware-dependent commands never match.
         string strDevType = GetMasterDeviceFwType(strMasterDeviceName, MasterDeviceFwVersion);
         XmlNode oRegion = m_oXmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
         XmlNode oAttrib = oRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");
         XmlNodeList oWriteCmdList = oAttrib.SelectNodes("WriteCmds/WriteCmd");
         foreach (XmlNode oWriteCmd in oWriteCmdList)
         {
            string strWriteCmdID = oWriteCmd.Attributes["ID"].Value;
            // A command counts as firmware-dependent only when the flag equals "1".
            // GetSupportedWriteCommands treats the mere presence of the attribute as dependent.
            if(oWriteCmd.Attributes["DevFwTypeDipendent"] != null && oWriteCmd.Attributes["DevFwTypeDipendent"].Value == "1")
            {
               if(oWriteCmd.SelectSingleNode("DevFwTypes/DevFwType[@ID=\"" + strDevType + "\"]") != null)
               {
                  // OK, compatible with the Gateway Master Device type/name
                  oWriteCmds.Add(strWriteCmdID);
                  // The "Default" attribute is then truly relevant
                  if(oWriteCmd.Attributes["Default"] != null)
                  {
                     // A Default attribute counts only when the command fits the master device
                     // firmware type; otherwise the scan continues.
                     return strWriteCmdID;
                  }
               }
            }
            else
            {
               oWriteCmds.Add(strWriteCmdID);
               if(oWriteCmd.Attributes["Default"] != null)
               {
                  return strWriteCmdID;
               }
            }
         }
         // If we were not able to determine the default Write cmd, choose the first one
         Debug.Assert(oWriteCmds.Count == 1, "DBase.GetDefaultWriteCommand() - Can't determine the default Write Command");
         // When no default matched, the first eligible command in document order is returned. If
         // none was eligible, oWriteCmds[0] throws ArgumentOutOfRangeException.
         return oWriteCmds[0];
      }

      /// <summary>
      /// Gets a value indicating whether the Attribute is Disabled (N2Open Read-only mode and Control Processor enabled)
      /// For Sys91, always return "false".
      /// </summary>
      public bool IsAttributeDisabled(GatewayDeviceAttribute oGwAttribute)
      {
         bool bIsDisabled = false;
         // Sys91 attributes are never disabled!
         if(oGwAttribute.GwPoint.GwDevice.DeviceTypeEnum == DeviceTypes.Sys91)
         {
            return false;
         }
         string strRegionID = oGwAttribute.GwPoint.Region;
         string strAttributeNumber = oGwAttribute.AttributeNumber;
         XmlNode oRegion = m_oXmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
         XmlNode oAttrib = oRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");
         if(oAttrib.Attributes["Disabled"] != null)
         {
            // Only the value "1" disables the attribute; an absent attribute or any other value
            // leaves it enabled.
            bIsDisabled = (oAttrib.Attributes["Disabled"].Value == "1");
         }
         return bIsDisabled;
      }

      /// <summary>
      /// Gets a value indicating if the attribute support COS Reading ("COS Change of State" only)
      /// For Sys91, always return "false"
      /// </summary>
      public bool IsCosReadingSupported(GatewayDeviceAttribute oGwAttribute)
      {
         bool bIsCosReadingSupported = false;
         // For Sys91 return always "false"...
         if(oGwAttribute.GwPoint.GwDevice.DeviceTypeEnum == DeviceTypes.Sys91)
         {
            return false;
         }
         string strRegionID = oGwAttribute.GwPoint.Region;
         string strAttributeNumber = oGwAttribute.AttributeNumber;
         XmlNode oRegion = m_oXmlDocN2.SelectSingleNode("N2Open/Regions/Region[@ID=\"" + strRegionID + "\"]");
         XmlNode oAttrib = oRegion.SelectSingleNode("Attributes/Attribute[@ID=\"" + strAttributeNumber + "\"]");
         if(oAttrib.Attributes["CosReadingSupported"] != null)
         {
            bIsCosReadingSupported = (oAttrib.Attributes["CosReadingSupported"].Value == "1");
         }
         return bIsCosReadingSupported;
      }

      /// <summary>
      /// Gets the display writable value.
      /// </summary>
      public bool IsDisplayWritable(GatewayDeviceAttribute oGwAttribute)
      {
         bool bDispWritable = false;
         GatewayDevice oDevice = oGwAttribute.GwPoint.GwDevice;
         switch(oDevice.DeviceTypeEnum)
         {
            case DeviceTypes.N2Open:
               bDispWritable = false;
               break;
            case DeviceTypes.Sys91:
               // The attribute short name is the point short name plus one separator character
               // plus the attribute part; for point "AI1" and attribute "AI1.VAL" this yields
               // "VAL".
               string strModuleShortName = oGwAttribute.ShortName.Substring(oGwAttribute.GwPoint.ShortName.Length + 1);
               // The point short name serves as the module short name here, and no "&" is stripped
               // from it as in GetSys91ModuleAddress.
               XmlNode oAttrib = pGetXmlNodeSys91Attribute(oDevice.DevSubType, oGwAttribute.GwPoint.ShortName, strModuleShortName);
               bDispWritable = (oAttrib.Attributes["ItemType"].Value == "DW");
               break;
         }
         return bDispWritable;
      }
      #endregion

      #region Private interface
      /// <summary>
      /// The method <c>DBase::pUnload()</c> releases the ressources allocated
      /// by the XML nodes and XML lists.
      /// </summary>
      private void pUnload()
      {
         // Once an instance is unloaded, any method call on it throws NullReferenceException.
         m_oXmlDocDX = null; // Gateway Sys91 configuration can be released
         m_oXmlDocTC = null; // Gateway Sys91 configuration can be released
         m_oXmlDocN2 = null; // Gateway N2Devices configuration can be released
         m_oXmlDocGwInfo = null; // Mappings between devices and the Gateway (Master Device + Binding+ SNVTs)
      }

      /// <summary>
      /// Get the XmlDocument by device sub type
      /// </summary>
      private XmlDocument pGetSys91XmlDoc(string strSubType)
      {
         Debug.Assert(strSubType == "DX" || strSubType == "TC", "DBase.pGetSys91XmlDoc() - Unexcpected value for parameter \"strSubType\"");
         // Any value other than "DX" falls through to the TC document in release builds.
         return (strSubType == "DX") ? m_oXmlDocDX : m_oXmlDocTC;
      }

      /// <summary>
      /// Gets the full filename from a XML file name.
      /// The search is performed first in the directory given by the XMLDB user environment variable, then in
      /// the directory of the executing assembly and in the Objects directories relative to its parent directory.
      /// </summary>
      private string pGetFullFileName(string strXmlFileName)
      {
         FileInfo oFileInfo;
         DirectoryInfo oDirInfo;
         string strFullFilenName;
         string strFullPath = null;
         string[] tstrFullPaths = new string[3];
         int iPos;
         bool bFound = false;
         
         // If the XML DB environment variable is not defined, then the detection of the variable will fail
         // But the application shouldn't fail then because of #2
         string strXMLDBPath = Environment.GetEnvironmentVariable("XMLDB", EnvironmentVariableTarget.User);
         if(String.IsNullOrEmpty(strXMLDBPath))
         {
            // Else the database root the rest of the program opened (DBConnections), if any.
            try { strXMLDBPath = JALBERIO.Common.DBConnections.GetInstance().DBRootPath; }
            catch (JALBERIO.Common.FrameworkNotInizializedException) { }
         }
         if(!String.IsNullOrEmpty(strXMLDBPath))
         {
            string strDevObjects = System.IO.Path.Combine(strXMLDBPath, @"Objects\O_gateway_id");
            String strFile = System.IO.Path.Combine(strDevObjects, strXmlFileName);
            if (File.Exists(strFile))
            {
               // A file under XMLDB takes priority over every location derived from the assembly.
               return strFile;
            }
         }

         // #1: Check if the file name exists in the directory of the executing assembly
         Assembly assembly = Assembly.GetExecutingAssembly();
         // The search is based on the assembly location, not the current working directory.
         oFileInfo = new FileInfo(assembly.Location);
         tstrFullPaths[0] = System.IO.Path.Combine(oFileInfo.Directory.FullName, strXmlFileName);

         // #2: Check if the file name exists in Niagara as-if we are in the Modules directory:
         oDirInfo = oFileInfo.Directory.Parent;
         strFullFilenName = System.IO.Path.Combine(oDirInfo.FullName, @"Objects\O_gateway_id");
         tstrFullPaths[1] = System.IO.Path.Combine(strFullFilenName, strXmlFileName);

         // #3: Check if the file name exists in Niagara as-if we are in the Server directory:
         oDirInfo = oFileInfo.Directory.Parent;
         strFullFilenName = System.IO.Path.Combine(oDirInfo.FullName, @"Server\Objects\O_gateway_id");
         tstrFullPaths[2] = System.IO.Path.Combine(strFullFilenName, strXmlFileName);

         // Search the file in the possible directories. Take the 1st taht matches...
         for (iPos = 0; iPos < tstrFullPaths.Length; iPos++)
         {
            if (File.Exists(tstrFullPaths[iPos]))
            {
               oFileInfo = new FileInfo(tstrFullPaths[iPos]);
               strFullPath = oFileInfo.FullName; // A copy
               bFound = true;
               break;
            }
         }
         // If the XML file name was not found, throw an exception
         if (!bFound)
         {
            // The exception carries no file name, so the message does not say which XML file was
            // missing.
            throw new FileNotFoundException();
         }
         return strFullPath;
      }

      /// <summary>
      /// Gets the XmlNode matching the XPATH expression.
      /// </summary>
      /// <param name="strDeviceSubType">Container of Sys91 VendorX type (i.e.: "DX", "TC").</param>
      /// <param name="strModuleShortName">Concatenated short name from the Module.</param>
      /// <param name="strAttribShortName">Concatenated short name from the Attribute and its suffix.</param>
      private XmlNode pGetXmlNodeSys91Attribute(string strDeviceSubType, string strModuleShortName, string strAttribShortName)
      {
         XmlNode oModule = pGetXmlNodeSys91Module(strDeviceSubType, strModuleShortName);
         string strModuleTypeId = oModule.Attributes.GetNamedItem("TypeId").Value.ToString();
         XmlNode oModuleType = oModule.OwnerDocument.SelectSingleNode("Device/ModuleTypes/ModuleType[@Id=\"" + strModuleTypeId + "\"]");
         XmlNode oAttrib = oModuleType.SelectSingleNode("Attribute[@ShortName=\"" + strAttribShortName + "\"]");
         Debug.Assert(oAttrib != null, "pGetXmlNodeSys91Attribute() - Sys91 Attribute not found");
         return oAttrib;
      }

      /// <summary>
      /// Gets the XmlNode matching the XPATH expression
      /// </summary>
      /// <param name="strDeviceSubType">Container of Sys91 VendorX type (i.e.: "DX", "TC").</param>
      /// <param name="strModuleShortName">Concatenated short name from the Module.</param>
      private XmlNode pGetXmlNodeSys91Module(string strDeviceSubType, string strModuleShortName)
      {
         XmlDocument oXmlDoc = (strDeviceSubType == "DX") ? m_oXmlDocDX : m_oXmlDocTC;
         // A missing module returns null, and callers dereference it without a check.
         XmlNode oNode = oXmlDoc.SelectSingleNode("Device/Modules/Module[@ShortName=\"" + strModuleShortName +"\"]");
         return oNode;
      }
      #endregion

      #region Private members
      /// <summary>
      /// There is a single shared instance for the process; it is created lazily by GetInstance()
      /// and cleared by Unload().
      /// </summary>
      static DBase ms_oInstance = null;
      //! XML documents
      XmlDocument m_oXmlDocDX = new XmlDocument();
      /// <summary>
      /// These documents are created at field initialization and filled by the constructor.
      /// </summary>
      XmlDocument m_oXmlDocTC = new XmlDocument();
      XmlDocument m_oXmlDocN2 = new XmlDocument();
      XmlDocument m_oXmlDocGwInfo = new XmlDocument();
      #endregion
   }
}
