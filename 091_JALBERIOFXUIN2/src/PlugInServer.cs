/*
 * Turns XML strings passed in by a host into a network profile and an N2 profile, then lets the
 * user edit the N2 profile, re-saves it, compiles it to hex tables, or writes PRN and
 * documentation files from it. Initialize must run first, because it stores the device name,
 * firmware version, measure system and SNVT path in fields that every later call reads. Each
 * public operation rebuilds the network profile with pCreateNetworkProfile and, when the N2 string
 * is non-empty, builds an N2 profile on top of it with pCreateN2Profile. Results return through
 * ref strings or are written to the named file.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Xml;


using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Exceptions;
using JALBERIO.FX.Types;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.N2;
using JALBERIO.FX.Compilers;
using JALBERIO.FX.Devices;

namespace JALBERIO.FX.UI.N2
{
    public class PlugInServer 
    {
        public PlugInServer()
        {
        }

        /// <summary>
        /// Opens the database connections on the folder two levels above the SNVT file: for
        /// "C:\db\Types\SNVTs.xml", GetDirectoryName gives "C:\db\Types" and then "C:\db".
        /// </summary>
        public void Initialize (string deviceName, string firmwareVersion, string measureSystem, string pathnameSVNTS)
        {
          _deviceName = deviceName;
          _firmwareVersion = firmwareVersion;
          _pathnameSVNTS = pathnameSVNTS;
          // The N2 configuration is read from the database the SNVT file belongs to (<db>\Types\SNVTs.xml).
          JALBERIO.Common.DBConnections.CreateInstance(Path.GetDirectoryName(Path.GetDirectoryName(Path.GetFullPath(pathnameSVNTS))));
          // Only the exact, case-sensitive text "SI" selects SI; any other value, including null,
          // selects US.
          _measureSystem = (measureSystem == "SI" ? MeasureSystem.SI : MeasureSystem.US);                
        }

        #region Public methods

	      //-------------------------------------------------------------------------
	      //
	      public void LaunchPlugIn (string networkProfileStream, ref string n2ProfileStream)
	      {
		      NetworkProfile networkProfile;		
		      N2FXProfileBuilder n2fxProfileBuilder;
    		  
		      IN2FXProfile n2fxProfile;
		      XmlNode saveStream;
    		  
    		  
		      // Only the empty string is rejected here; the check is repeated in pShowDialog.
		      if (_deviceName == "")
        		  throw new N2Exception("Device Name attribute cannot be an empty string");

          networkProfile = pCreateNetworkProfile(networkProfileStream);
    		  
		      n2fxProfileBuilder = new N2FXProfileBuilder(_deviceName, _firmwareVersion);
    		  
		      // An existing N2 profile is attached so the dialog starts from it; with an empty
		      // string the dialog gets the network profile alone.
		      if (n2ProfileStream != "")
        		  networkProfile.ProtocolProfile = pCreateN2Profile(networkProfile, n2ProfileStream);
    		  
		      n2fxProfile = pShowDialog(networkProfile);
		      
		      // A null result from the dialog clears the caller's string, as does a save that
		      // returns null.
		      if (n2fxProfile != null) 
		      {
        		  saveStream = n2fxProfileBuilder.Save(n2fxProfile);
        		  
        		  if (saveStream != null)
          			  n2ProfileStream = saveStream.OuterXml;
        		  else
          			  n2ProfileStream = "";
		      }
		      else
      		  n2ProfileStream = "";
    	}

        /// <summary>
        /// Rebuilds the stored N2 profile against the current network profile and saves it again,
        /// so the returned text matches the network profile as it is now.
        /// </summary>
        public void SynchronizePlugIn(string networkProfileStream, ref string n2ProfileStream, ref bool bSynchronized)
        {
            string oldN2ProfileStream = "";
            NetworkProfile networkProfile = pCreateNetworkProfile(networkProfileStream);

            // With an empty N2 string, neither ref argument is changed, so bSynchronized keeps
            // whatever value the caller passed in.
            if (n2ProfileStream != "")
            {
                N2FXProfileBuilder n2fxProfileBuilder = new N2FXProfileBuilder(_deviceName, _firmwareVersion);

                networkProfile.ProtocolProfile = pCreateN2Profile(networkProfile, n2ProfileStream);

                // Save the N2 profile to a string
                XmlNode saveStream = n2fxProfileBuilder.Save((IN2FXProfile) networkProfile.ProtocolProfile);
                // If the save returns null, oldN2ProfileStream stays "", so the flag below becomes
                // true and the caller's string is cleared.
                if (saveStream != null)
                    oldN2ProfileStream = saveStream.OuterXml;

                // True means the re-saved text differs from the text passed in, i.e. the stored
                // profile changed.
                bSynchronized = (oldN2ProfileStream != n2ProfileStream);
                n2ProfileStream = oldN2ProfileStream;

            }
          }
        
      

        //-------------------------------------------------------------------------
        //
        public void CompilePlugIn ( string networkProfileStream, 
									string n2ProfileStream, 
									ref	string compiledStream, 
									ref	string compiledStreamExt )
        {
            NetworkProfile networkProfile		= pCreateNetworkProfile(networkProfileStream);	// Step 1. - Generate a network profile instance

            XmlConfigurationN2Profile n2Profile = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmwareVersion);
            

            // The export mode comes from the configuration for an empty device built from this
            // name and firmware; NotSupported skips compiling and returns two empty strings.
            eCompileTableMode exportMode = n2Profile.GetExportMode(new DeviceFactory().CreateDeviceEmpty(_deviceName, _firmwareVersion));
            if(exportMode != eCompileTableMode.NotSupported)
            {
              // With an empty N2 string, ProtocolProfile keeps whatever pCreateNetworkProfile gave
              // it, and the casts below use that value.
              if (n2ProfileStream != "")
          networkProfile.ProtocolProfile		= pCreateN2Profile(networkProfile,n2ProfileStream);	// Step 3. - Generate a protocol profile instance  (only if one is passed in)
              N2Compiler n2Compiler				= new N2Compiler(_deviceName, _firmwareVersion, 
              																			 Path.GetDirectoryName(Path.GetDirectoryName(Path.GetFullPath(_pathnameSVNTS))));	// Step 4. - Instantiate a compiler object (on the SNVT file's database)
              CDBApplicationTable appTblStandard   = null;

              // Initialize the CDBObject that will contain the compiled N2 profile
        		 CDBApplicationTable appTblExtended = null;

              // Standard fills only the standard table and Extended only the unoptimized extended
              // one. ExtendedOptimized and Full both fill the standard table and the extended
              // table, passing true and false respectively. Any other mode leaves both tables
              // null.
              switch (exportMode)
              {
                case (eCompileTableMode.Standard):
                  appTblStandard = n2Compiler.CompileN2TableStandard((IN2FXProfile)networkProfile.ProtocolProfile);
                  break;
                case (eCompileTableMode.Extended):
                  appTblExtended = n2Compiler.CompileN2TableExtended((IN2FXProfile)networkProfile.ProtocolProfile, false);
                  break;
                case(eCompileTableMode.ExtendedOptimized):
                  appTblStandard = n2Compiler.CompileN2TableStandard((IN2FXProfile)networkProfile.ProtocolProfile);
                  appTblExtended = n2Compiler.CompileN2TableExtended((IN2FXProfile)networkProfile.ProtocolProfile, true);
                  break;
                case(eCompileTableMode.Full):
              appTblStandard = n2Compiler.CompileN2TableStandard((IN2FXProfile)networkProfile.ProtocolProfile);
              appTblExtended = n2Compiler.CompileN2TableExtended((IN2FXProfile)networkProfile.ProtocolProfile, false);
                  break;
                default:
                  break;
              }


               // A table left null yields "", so in Extended mode, for example, compiledStream is
               // "" and compiledStreamExt holds the hex text.
               compiledStream = appTblStandard != null ? ExportManager.ByteToHex(appTblStandard.Area): "";		// Step 8. - Generate the standard N2.N2 file
               compiledStreamExt = appTblExtended != null ? ExportManager.ByteToHex(appTblExtended.Area) : "";			  // Step 9. - Generate the extended N2.N2 file
            }
            else
            {
              compiledStream = "";
              compiledStreamExt = "";
            }
          
        }


	      //-------------------------------------------------------------------------
	      //
	      public void GeneratePRN (string networkProfileStream, string n2ProfileStream, 
                                  string fileName)
	      {
		      NetworkProfile networkProfile = pCreateNetworkProfile(networkProfileStream);		// Step 1. - Generate a network profile instance
		      N2FXProfileBuilder n2FxProfileBuilder = new N2FXProfileBuilder(_deviceName, _firmwareVersion);
		      
		      // An empty N2 string raises an IOException and writes nothing.
		      if (n2ProfileStream != "")
		      {
	          	IN2FXProfile n2Profile = pCreateN2Profile(networkProfile, n2ProfileStream);			// Step 3. - Generate an N2 profile instance
	            

	          	// The factory result is cast to PRNBuilder so its properties can be set below.
	          	PRNBuilder prnBuilder = (PRNBuilder)new N2Factory().CreatePRNBuilder(n2Profile);							// Instantiate a PRNBuilder

				prnBuilder.FileName		= fileName;
	            prnBuilder.OperatorName	= "" ;
	            prnBuilder.JobName		= "";
	            prnBuilder.MeasureSystem	= (eMeasureSystem)_measureSystem;
	            // The group, application and operator fields are fixed values; only the file name,
	            // device name and measure system vary with the call.
	            prnBuilder.DeviceGroup		= "VND";
	            prnBuilder.DeviceName		= _deviceName;
	            prnBuilder.ApplicationGroup	= "none";
	            prnBuilder.ApplicationName	= "none";
	            
	            
	            // Any exception from Write is rethrown as an IOException that carries only the
	            // original message, not the original exception.
	            try
				{
					prnBuilder.Write();
				}
				catch (Exception exc)
				{
					throw new IOException("The PRN File has not been generated: " + exc.Message);
				}
			}
			else
			{
				throw new IOException("The PRN File has not been generated: invalid profile");
			}
		}

	      //-------------------------------------------------------------------------
	      //
	      public void GenerateDocumentation (string networkProfileStream, string n2ProfileStream,
	                                     string fileName)
	      {
		      NetworkProfile networkProfile = pCreateNetworkProfile(networkProfileStream);		// Step 1. - Generate a network profile instance
		      N2FXProfileBuilder n2FxProfileBuilder = new N2FXProfileBuilder(_deviceName, _firmwareVersion);
		      
		      if (n2ProfileStream != "")
		      {
		      	IN2FXProfile n2Profile = pCreateN2Profile(networkProfile, n2ProfileStream);			// Step 3. - Generate an N2 profile instance
		      	DocumentationBuilder docBuilder = new DocumentationBuilder(n2Profile, fileName, _measureSystem);
		      	// DocumentationBuilder reports failure through the returned text rather than by
		      	// throwing; null or empty means the file was written.
		      	string exceptionMessage = docBuilder.Write();
				if (!string.IsNullOrEmpty(exceptionMessage)) throw new IOException("The N2 Documentation File has not been generated: " + exceptionMessage);
			}
			else
			{
				throw new IOException("The N2 Documentation File has not been generated: invalid profile");
			}
		}
		
        #endregion

      	#region Private methods
        
        //-------------------------------------------------------------------------
        //
        private NetworkProfile pCreateNetworkProfile (string networkProfileStream)
        {
          // Data types used while building the profile are resolved against the SNVT file given to
          // Initialize.
          TypeBuilderEx typeBuilder = TypeBuilderEx.GetInstance(_pathnameSVNTS);
          ApdNewNetworkProfileBuilder apdProfileBuilder	= new ApdNewNetworkProfileBuilder(typeBuilder);
    		  
          XmlDocument configStream	= new XmlDocument();
          configStream.LoadXml(networkProfileStream);
    		  
          // The XPath finds the first ApplicationProfile under a Configuration element anywhere in
          // the document; if none exists, Build receives null.
          return apdProfileBuilder.Build( (XmlElement) configStream.SelectSingleNode("//Configuration/ApplicationProfile") );
        }

        //-------------------------------------------------------------------------
        //
        private IN2FXProfile pCreateN2Profile ( NetworkProfile networkProfile,
	      	                                      string n2ProfileStream )
        {
          N2FXProfileBuilder n2fxProfileBuilder = new N2FXProfileBuilder(_deviceName, _firmwareVersion);
              
          XmlDocument n2Profile = new XmlDocument();
          n2Profile.LoadXml(n2ProfileStream);
              
          // The relative path "N2Profile" matches only a root element of that name; any other root
          // gives Build a null element.
          return n2fxProfileBuilder.Build( networkProfile, (XmlElement) n2Profile.SelectSingleNode("N2Profile") );
        }

        //-------------------------------------------------------------------------
        //
        private IN2FXProfile pShowDialog(NetworkProfile networkProfile)
        {
          // Repeats the empty-name check so the Controller is never built for an empty device
          // name.
          if (_deviceName == "") throw new N2Exception("Device Name attribute cannot be an empty string");

          Controller controller = new Controller(networkProfile, _deviceName, _firmwareVersion , _measureSystem);
          
          return controller.Execute();
        }

        //-------------------------------------------------------------------------
        //
        public Boolean IsDeviceSupported(string strDeviceName)
        {
            // Does not depend on Initialize: the configuration is fetched with empty name and
            // firmware, and the device is built with an empty firmware version.
            XmlConfigurationN2Profile n2Profile = XmlConfigurationN2Profile.GetInstance("", "");
            return n2Profile.IsDeviceSupported(new DeviceFactory().CreateDeviceEmpty(strDeviceName, ""));
        }

	#endregion

	#region Private Members
        
        private MeasureSystem		_measureSystem;
        /// <summary>
        /// Initialized to "" so the comparisons with "" work even before Initialize runs.
        /// </summary>
        private string          _deviceName             = "";
        private string          _firmwareVersion        = "";
        private string          _pathnameSVNTS          = "";

	#endregion
    }
}
