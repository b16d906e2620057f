/*
 * Hosts the LON plug-in behind a string-based interface: each public entry point receives the
 * network profile and the LON profile as XML text, rebuilds them as objects, synchronizes the LON
 * side with the network side, and hands results back as XML, a hex string or files. Initialize
 * must run first, because every other method reads the connections and measure system it stores.
 * LaunchPlugIn goes through pShowDialog, which picks an editing form by profile type and can
 * reopen the profile in fast-map mode when the user asks to switch. The compatibility helpers at
 * the end bring an older profile into the shape the fast-map form expects before that switch.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.IO;

namespace JALBERIO.FX.UI.LON
{
    /// <summary>
    /// Stateful across calls: the fields below are filled once by Initialize and then shared by
    /// every entry point, so one instance serves one device.
    /// </summary>
    public class LONPlugInServer 
    {
        /// <summary>
        /// Dialog sizes in pixels; the width depends on which form pShowDialog opens (fast map,
        /// fixed map or backward compatibility), and all three share the same height.
        /// </summary>
        private const int K_FORM_FAST_WIDTH = 1040;
        private const int K_FORM_FIXED_WIDTH = 980;
        private const int K_FORM_BACKWARD_COMPATIBILITY_WIDTH = 870;
        private const int K_FORM_HEIGHT = 580;

        /// <summary>
        /// Stays "" until Initialize accepts a supported device; it is passed to the profile
        /// builders, the compiler and the XIF builder.
        /// </summary>
        string _deviceName = "";
        /// <summary>
        /// Set only by Initialize, and only when the device is supported.
        /// </summary>
        JALBERIO.Common.UoM.MeasureSystem _measureSystem;
        /// <summary>
        /// Opened by Initialize even for unsupported devices; it supplies the SNVT file for
        /// TypeBuilderEx, the profiles path and the connections handed to the forms.
        /// </summary>
        JALBERIO.Common.DBConnections _connections;

        public LONPlugInServer()
        {
        }

        /// <summary>
        /// The deviceName comes back blank when the device is not supported (the LON capabilities are
        /// read from the database, so it is opened first), and the other fields stay unset.
        /// </summary>
        public void Initialize(ref string deviceName, string measureSystem, string pathnameSVNTS)
        {
            // The connections are created before the support check, so they exist even when the
            // device is rejected and the method returns early.
            _connections = new JALBERIO.Common.DBConnections(pathnameSVNTS);
            if (JALBERIO.FX.Profiles.LON.LONConfig.GetInstance().IsDeviceSupported(deviceName) == false)
            {
                deviceName = "";
                return;
            }
            _deviceName = deviceName;
            // Only the exact string "SI" selects SI; any other value, including "si" or "", falls
            // back to US.
            _measureSystem = (measureSystem == "SI" ? JALBERIO.Common.UoM.MeasureSystem.SI : JALBERIO.Common.UoM.MeasureSystem.US);
        }

        /// <summary>
        /// Returns false only when the user cancels the initial mode selection, and then the ref
        /// stream is left untouched. An empty LONProfileStream means no profile exists yet, so the
        /// dialog builds a new one instead of editing.
        /// </summary>
        public bool LaunchPlugIn(string networkProfileStream, ref string LONProfileStream)
        {
            JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem);
            JALBERIO.FX.Profiles.NetworkProfile iNetProfile = pCreateNetworkProfile(networkProfileStream);
            // Without a LON stream, ProtocolProfile is left as it came from the network profile
            // builder, and that decides whether the dialog edits or creates.
            if (LONProfileStream != "") iNetProfile.ProtocolProfile = pCreateLONProfile(iNetProfile, LONProfileStream);
            Syncronizer theSyncronizer = null;
            // A full synchronization runs before editing, so the form opens on a profile that
            // already matches the current network points.
            if (iNetProfile.ProtocolProfile != null)
            {
                theSyncronizer = Syncronizer.CreateInstance(iNetProfile, (JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile);
                theSyncronizer.SyncronizeAll(_measureSystem);
                theSyncronizer = null;
            }
            JALBERIO.FX.Profiles.LON.LONProfile theLONProfile = pShowDialog(iNetProfile);
            // A null result means the mode selection dialog was cancelled.
            if (theLONProfile == null) return false;

            iNetProfile.ProtocolProfile = theLONProfile;
            // After editing, only the system variables and the NV and CP self-documentation are
            // resynchronized, which is a narrower step than the SyncronizeAll done before the
            // dialog.
            if (iNetProfile.ProtocolProfile != null)
            {
                theSyncronizer = Syncronizer.CreateInstance(iNetProfile, (JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile);
                theSyncronizer.SyncronizeSystemLonVars();
                theSyncronizer.SyncronizeNVSelfDocs(_measureSystem);
                theSyncronizer.SyncronizeCPSelfDocs(_measureSystem);
                theSyncronizer = null;
            }
            XmlNode xmlLONProfileStream = theLONProfileBuilder.Save(theLONProfile);
            // When the builder yields no XML node, the caller receives an empty stream.
            if (xmlLONProfileStream != null) LONProfileStream = xmlLONProfileStream.OuterXml;
            else LONProfileStream = "";
            return true;
        }

        /// <summary>
        /// Re-serializes the stored LON profile after a full synchronization and reports through
        /// bSynchronized whether that changed its XML. With an empty lonNProfileStream nothing runs
        /// and both ref arguments keep their incoming values.
        /// </summary>
        public void SynchronizePlugIn(string networkProfileStream, ref string lonNProfileStream, ref bool bSynchronized)
        {
            string combStream = "";

            JALBERIO.FX.Profiles.NetworkProfile iNetProfile = pCreateNetworkProfile(networkProfileStream);
            if (lonNProfileStream != "")
            {
                JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem);

                iNetProfile.ProtocolProfile = pCreateLONProfile(iNetProfile, lonNProfileStream);
                Syncronizer theSyncronizer;
                if (iNetProfile.ProtocolProfile != null)
                {
                    theSyncronizer = Syncronizer.CreateInstance(iNetProfile, (JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile);
                    theSyncronizer.SyncronizeAll(_measureSystem);
                }
                XmlNode xmlLONProfileStream = theLONProfileBuilder.Save((JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile);
                if (xmlLONProfileStream != null) combStream = xmlLONProfileStream.OuterXml;

                // The comparison is textual: any difference between the saved XML and the incoming
                // string, even one that came only from serialization, sets bSynchronized to true.
                bSynchronized = combStream != lonNProfileStream;
                lonNProfileStream = combStream;
            }
        }

        /// <summary>
        /// Builds the profiles the same way LaunchPlugIn does, compiles the LON profile into an
        /// application table for the stored device name, and returns the table's byte area as text
        /// through ExportManager.ByteToHex.
        /// </summary>
        public void CompilePlugIn(string networkProfileStream, string LONProfileStream, ref string compiledStream)
        {
            JALBERIO.FX.Profiles.NetworkProfile iNetProfile = pCreateNetworkProfile(networkProfileStream);
            if (LONProfileStream != "") iNetProfile.ProtocolProfile = pCreateLONProfile(iNetProfile, LONProfileStream);
            JALBERIO.FX.Compilers.LONCompiler compiler = new JALBERIO.FX.Compilers.LONCompiler(_deviceName);
            CDBApplicationTable table = compiler.CompileLONTable((JALBERIO.Common.Network.LON.ILONProfile)iNetProfile.ProtocolProfile);
            compiledStream = ExportManager.ByteToHex(table.Area);
        }

        /// <summary>
        /// XmlDocument.LoadXml throws on malformed text. The XPath "//" finds
        /// Configuration/ApplicationProfile at any depth, and the first match is the one built.
        /// </summary>
        private JALBERIO.FX.Profiles.NetworkProfile pCreateNetworkProfile(string networkProfileStream)
        {
            JALBERIO.FX.Profiles.ApdNewNetworkProfileBuilder netBuilder = new JALBERIO.FX.Profiles.ApdNewNetworkProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile));
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(networkProfileStream);
            return netBuilder.Build((XmlElement)xmlDoc.SelectSingleNode("//Configuration/ApplicationProfile"));
        }

        /// <summary>
        /// The relative path "LONProfile" is evaluated from the document node, so it matches only
        /// when LONProfile is the root element of the stream.
        /// </summary>
        private JALBERIO.Common.Network.LON.ILONProfile pCreateLONProfile(JALBERIO.Common.Network.INetworkProfile networkProfile, string profileStream)
        {
            JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem, _deviceName);
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(profileStream);
            return (JALBERIO.FX.Profiles.LON.LONProfile)theLONProfileBuilder.Build(networkProfile, (XmlElement)xmlDoc.SelectSingleNode("LONProfile"));
        }

        /// <summary>
        /// Returns the edited LON profile, or null when the user cancels the mode selection for a
        /// new profile. An existing profile is edited as a Clone, so the instance held by the
        /// network profile is not the one the forms work on.
        /// </summary>
        private JALBERIO.FX.Profiles.LON.LONProfile pShowDialog(JALBERIO.FX.Profiles.NetworkProfile networkProfile)
        {
            JALBERIO.FX.Profiles.LON.LONProfile outLONProfile;
            // The initial value matters only when the profile already exists; the new-profile
            // branch overwrites it before asking the user.
            JALBERIO.Common.Network.LON.eLONProfileType type = JALBERIO.Common.Network.LON.eLONProfileType.FastMap;
            string strMessage = "";
            string refReason = "";
            if (networkProfile.ProtocolProfile != null)
            {
                outLONProfile = (JALBERIO.FX.Profiles.LON.LONProfile)((JALBERIO.FX.Profiles.LON.LONProfile)networkProfile.ProtocolProfile).Clone();

                JALBERIO.FX.Profiles.LON.LONProfileValidator theValidator = null;
                // Validation errors are only shown to the user; the dialog still opens, so the
                // profile can be fixed in the form.
                if (((JALBERIO.FX.Profiles.LON.LONProfile)networkProfile.ProtocolProfile).IsValid(ref refReason, ref theValidator) == false)
                {
                    MessageBox.Show("The following error in the LON Protocol must be fixed:\n" + refReason, "Error",
                                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            else
            {
                string knxFileName = "";
                // FixedMap is handed to the selection dialog as the preselected mode, and the
                // dialog writes the user's choice back through the ref argument.
                type = JALBERIO.Common.Network.LON.eLONProfileType.FixedMap;
                if (this.pSelectPluginModeRunning(ref type, true, ref knxFileName) != DialogResult.OK) return null;

                JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = null;
                // Fast map builds the LON profile directly from the network profile; any other
                // choice builds it from the template file picked in the selection dialog
                // (knxFileName).
                if (type == JALBERIO.Common.Network.LON.eLONProfileType.FastMap)
                {
                    theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem, _deviceName);
                    outLONProfile = (JALBERIO.FX.Profiles.LON.LONProfile)theLONProfileBuilder.Build(networkProfile);
                }
                else
                {
                    theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilderFromTemplate(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem, _deviceName);
                    outLONProfile = (JALBERIO.FX.Profiles.LON.LONProfile)((JALBERIO.FX.Profiles.LON.LONProfileBuilderFromTemplate)theLONProfileBuilder).Build(knxFileName);
                }

                // Only the CP self-documentation is synchronized for a newly built profile before
                // Type is set from the user's choice.
                Syncronizer theSyncronizer = Syncronizer.CreateInstance(networkProfile, outLONProfile);
                theSyncronizer.SyncronizeCPSelfDocs(_measureSystem);

                outLONProfile.Type = type;
                JALBERIO.FX.Profiles.LON.LONProfileValidator theValidator = null;
                if (outLONProfile.IsValid(ref refReason, ref theValidator) == false)
                {
                    MessageBox.Show("The following error in the LON Protocol must be fixed:\n" + refReason, "Error",
                                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            BaseLONPlugInFormController theController = null;
            JALBERIO.FX.Types.TypeBuilderEx theTypeBuilder = JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile);
            Form theForm = null;
            // Backward compatibility gets its own form and no controller, so theController stays
            // null on that path. The other two types create a controller, pass it to a
            // LONPlugInForm, and then call Load, which needs the form to exist.
            switch (outLONProfile.Type)
            {
                case JALBERIO.Common.Network.LON.eLONProfileType.BackwardCompatibility:
                    theForm = new FrmLONBackwardCompatibility((JALBERIO.FX.Profiles.NetworkProfile)networkProfile, (JALBERIO.FX.Profiles.LON.LONProfile)outLONProfile, _measureSystem, _connections);
                    theForm.Size = new System.Drawing.Size(K_FORM_BACKWARD_COMPATIBILITY_WIDTH, K_FORM_HEIGHT);
                    break;
                case JALBERIO.Common.Network.LON.eLONProfileType.FastMap:
                    theController = new LONPlugInFormControllerFastMap(networkProfile, outLONProfile, _deviceName, _measureSystem, theTypeBuilder, _connections);
                    theForm = new LONPlugInForm(theController, outLONProfile, _connections, (JALBERIO.FX.Profiles.NetworkProfile)networkProfile);
                    theForm.Size = new System.Drawing.Size(K_FORM_FAST_WIDTH, K_FORM_HEIGHT);
                    theController.Load((LONPlugInForm)theForm, _connections);
                    break;
                case JALBERIO.Common.Network.LON.eLONProfileType.FixedMap:
                    theController = new LONPlugInFormControllerFixed(networkProfile, outLONProfile, _deviceName, _measureSystem, theTypeBuilder, _connections);
                    theForm = new LONPlugInForm(theController, outLONProfile, _connections, (JALBERIO.FX.Profiles.NetworkProfile)networkProfile);
                    theForm.Size = new System.Drawing.Size(K_FORM_FIXED_WIDTH, K_FORM_HEIGHT);
                    theController.Load((LONPlugInForm)theForm, _connections);
                    break;
                default:
                    // Any other profile type is rejected before a form is shown.
                    throw new JALBERIO.FX.UI.LON.Exception.LONUIException(JALBERIO.FX.UI.LON.Exception.LONUIException.eLONUIExceptionExceptionType.ArgumentNull);
            }

            theForm.ShowDialog();

            // The cast assumes every form created above implements ISwitchableForm; MustSwitchMode
            // is read after the modal dialog closes.
            ISwitchableForm switchableForm = (ISwitchableForm)theForm;
            if (switchableForm.MustSwitchMode)
            {
                // The switch always ends in fast-map mode. A fixed-map session continues from the
                // controller's edited OutProfile; otherwise outLONProfile is converted in place
                // through pConvertProfile.
                JALBERIO.FX.Profiles.LON.LONProfile theLONProfileBackup = null;
                theForm.Dispose();
                if (outLONProfile.Type == JALBERIO.Common.Network.LON.eLONProfileType.FixedMap)
                {
                    theLONProfileBackup = theController.OutProfile;
                }
                else
                {
                    theLONProfileBackup = pConvertProfile(outLONProfile);
                }
                // For the non-fixed case pConvertProfile returns the same object, so this line
                // also sets outLONProfile.Type to FastMap. The check below then returns the new
                // controller's OutProfile, even when editing started in backward-compatibility
                // mode.
                theLONProfileBackup.Type = JALBERIO.Common.Network.LON.eLONProfileType.FastMap;

                Syncronizer theSyncronizer = Syncronizer.CreateInstance(networkProfile, outLONProfile);
                theSyncronizer.SyncronizeAll(_measureSystem);

                theController = new LONPlugInFormControllerFastMap(networkProfile, theLONProfileBackup, _deviceName, _measureSystem, theTypeBuilder, _connections);
                theForm = new LONPlugInForm(theController, theLONProfileBackup, _connections, (JALBERIO.FX.Profiles.NetworkProfile)networkProfile);
                theController.Load((LONPlugInForm)theForm, _connections);
                // ApplyChanges runs right after Load and before the form is shown, so the
                // converted profile is committed through the fast-map controller up front.
                theController.ApplyChanges();
                theForm.Size = new System.Drawing.Size(K_FORM_FAST_WIDTH, K_FORM_HEIGHT);
                theForm.ShowDialog();
            }

            // A backward-compatibility session that did not switch has no controller, so the
            // profile edited by FrmLONBackwardCompatibility is returned directly. Every other path
            // returns the OutProfile of the last controller created.
            if (outLONProfile.Type == JALBERIO.Common.Network.LON.eLONProfileType.BackwardCompatibility) 
            {
                return outLONProfile;
            }
            else
            {
                return theController.OutProfile;
            }
        }

        /// <summary>
        /// Shows the mode selection dialog with device capabilities built without a profile (null)
        /// for the current device. The return value is the dialog's result in every case, but type
        /// and fileName are written back only on OK.
        /// </summary>
        private DialogResult pSelectPluginModeRunning(ref JALBERIO.Common.Network.LON.eLONProfileType type, bool isFirstTime, ref string fileName)
        {
            SelectMapping theSelection = new SelectMapping(_deviceName, isFirstTime, _connections.ProfilesPath);

            JALBERIO.FX.Profiles.LON.LONDeviceCaps devCaps = JALBERIO.FX.Profiles.LON.LONDeviceCaps.CreateInstance((JALBERIO.FX.Profiles.LON.LONProfile)null, _deviceName, JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem);
            theSelection.LONDeviceCapabilities = devCaps;
            theSelection.PlugInModeRunning = type;

            theSelection.ShowDialog();
            if (theSelection.DialogResult == DialogResult.OK)
            {
                type = theSelection.PlugInModeRunning;
                // A template file name is read only for fixed map; for other modes fileName keeps
                // its incoming value.
                if (type == JALBERIO.Common.Network.LON.eLONProfileType.FixedMap) fileName = theSelection.GetFileName();
            }

            return theSelection.DialogResult;
        }

        /// <summary>
        /// Delegates to the LONConfig singleton and does not depend on Initialize having accepted a
        /// device.
        /// </summary>
        public bool IsDeviceSupported(string strDeviceName)
        {
            return JALBERIO.FX.Profiles.LON.LONConfig.GetInstance().IsDeviceSupported(strDeviceName);
        }

        /// <summary>
        /// Returns true without checking anything when LONProfileStream is empty, since no LON
        /// profile is built then. strReason is written only when validation fails.
        /// </summary>
        public bool IsValid(string networkProfileStream, string LONProfileStream, ref string strReason)
        {
            bool boResp = true;

                JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem);
                JALBERIO.FX.Profiles.NetworkProfile iNetProfile = this.pCreateNetworkProfile(networkProfileStream);
                JALBERIO.FX.Profiles.LON.LONProfile theLONProfile = null;
                if (LONProfileStream != "")
                {
                    iNetProfile.ProtocolProfile = this.pCreateLONProfile(iNetProfile, LONProfileStream);
                    theLONProfile = (JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile;
                }
                Syncronizer theSyncronizer = null;
                if (iNetProfile.ProtocolProfile != null)
                {
                    JALBERIO.FX.Profiles.LON.LONProfile llProfile = (JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile;
                    theSyncronizer = Syncronizer.CreateInstance(iNetProfile, llProfile);
                    // Only the application points are synchronized here, not the
                    // self-documentation as in the other entry points.
                    theSyncronizer.SyncronizeAppPoints();
                    theSyncronizer = null;

                    JALBERIO.FX.Profiles.LON.LONProfileValidator theValidator = null;

                    // FX05 cards use their own validator, which also gets a ProfileMapper over a
                    // new list built from the network items; every other card type uses the base
                    // LONProfileValidator.
                    if (((JALBERIO.FX.Profiles.LON.LONDeviceCaps)llProfile.DeviceCapabilities).LONCardType == JALBERIO.Common.Network.LON.eLONCardType.FX05)
                        theValidator = new JALBERIO.FX.Profiles.LON.FX05LONProfileValidator(llProfile, new JALBERIO.FX.Profiles.LON.ProfileMapper(llProfile, new System.Collections.Generic.List<JALBERIO.Common.Items.INetworkItem>(iNetProfile.NetworkItems)));
                    else
                        theValidator = new JALBERIO.FX.Profiles.LON.LONProfileValidator(llProfile);
                    boResp = theValidator.IsValid();
                    if (!boResp) strReason = theValidator.GetErrorMessage();
                }

            return boResp;
        }

        #region Old Profiles compatibility functions
        /// <summary>
        /// Changes the profile in place and returns the same instance. Functional blocks are
        /// normalized first because pCheckNVSelfDoc falls back to index 1 of FunctionalBlocks, and
        /// pCheckFunBlocks guarantees at least two blocks.
        /// </summary>
        private JALBERIO.FX.Profiles.LON.LONProfile pConvertProfile(JALBERIO.FX.Profiles.LON.LONProfile oLONProfile)
        {
            this.pCheckFunBlocks(oLONProfile);
            this.pCheckNVSelfDoc(oLONProfile);
            this.pCheckCPFunctionalBlock(oLONProfile);
            this.pCheckCPMinOutTimeSelfDoc(oLONProfile);

            return oLONProfile;
        }

        /// <summary>
        /// Every CP that Utility.IsCPMinSenTime recognizes is switched off and loses its linked
        /// items. The cast assumes each such CP is a LONNetworkTuningCP.
        /// </summary>
        private void pCheckCPMinOutTimeSelfDoc(JALBERIO.FX.Profiles.LON.LONProfile oLONProfile)
        {
            foreach (JALBERIO.FX.Profiles.LON.LONNetworkCP oCP in oLONProfile.CPItems)
            {
                if (JALBERIO.FX.Profiles.LON.Utility.IsCPMinSenTime(oCP))
                {
                    oCP.Applicability = JALBERIO.Common.Network.LON.eLONApplicability.Off;
                    ((JALBERIO.FX.Profiles.LON.LONNetworkTuningCP)oCP).LinkedItem.Clear();
                }
            }
        }

        /// <summary>
        /// Picks one non-node block, the non-zero-key block held when both kinds are first seen.
        /// Keys [0, 20000, 5] give 20000; keys [5, 7, 0] give 7. Without a key-0 block the last
        /// non-zero block is used. System-variable CPs are detached from any block, and all other
        /// CPs are attached to the chosen one, or to null if there is none.
        /// </summary>
        private void pCheckCPFunctionalBlock(JALBERIO.FX.Profiles.LON.LONProfile oLONProfile)
        {
            JALBERIO.FX.Profiles.LON.LONFunctionalBlock funcBlock = null;
            JALBERIO.FX.Profiles.LON.LONFunctionalBlock funcNodeBlock = null;

            foreach (JALBERIO.FX.Profiles.LON.LONFunctionalBlock block in oLONProfile.FunctionalBlocks)
            {
                if (block.Key == 0)
                    funcNodeBlock = block;
                else
                    funcBlock = block;
                if (funcBlock != null && funcNodeBlock != null)
                {
                    break;
                }
            }

            foreach (JALBERIO.FX.Profiles.LON.LONNetworkCP theCP in oLONProfile.CPItems)
            {
                if (theCP.IsSystemVariable)
                    theCP.FunctionalBlock = null;
                else
                    theCP.FunctionalBlock = funcBlock;
            }
        }

        /// <summary>
        /// The first pass assigns each non-system NV the block whose position is read from its
        /// self-documentation, then recalculates that text. The second pass walks the NVs from last
        /// to first and, for each whose self-documentation is not unique, sets FBIndex to -1 and
        /// recalculates it.
        /// </summary>
        private void pCheckNVSelfDoc(JALBERIO.FX.Profiles.LON.LONProfile oLONProfile)
        {
            int index;
            JALBERIO.FX.Profiles.LON.LONNetworkNV theNV;
            
            foreach (JALBERIO.Common.Network.LON.ILONNetworkNV oNV in oLONProfile.NVItems)
            {
                theNV = (JALBERIO.FX.Profiles.LON.LONNetworkNV)oNV;
                if (theNV.IsSystemVariable == false)
                {
                    index = JALBERIO.FX.Profiles.LON.Utility.GetFunctBlockPosFromSelfDoc(theNV.SelfDocumentation);
                    // A position that is negative or past the end of the list falls back to index
                    // 1. With three blocks, a parsed 5 or -1 both give 1; pCheckFunBlocks has
                    // already ensured that index exists.
                    if (index > oLONProfile.FunctionalBlocks.Count - 1 || index < 0) index = 1;
                    theNV.FunctionalBlock = oLONProfile.FunctionalBlocks[index];
                    theNV.SelfDocumentation = JALBERIO.FX.Profiles.LON.Utility.CalculateNVSelfDoc(theNV, oLONProfile);
                }
            }

            // Note that this pass also visits system-variable NVs, unlike the first pass.
            for (index = oLONProfile.NVItems.Count - 1; index > -1; index--)
            {
                theNV = (JALBERIO.FX.Profiles.LON.LONNetworkNV)oLONProfile.NVItems[index];
                if (JALBERIO.FX.Profiles.LON.Utility.IsNVSelfDocUnique(theNV, oLONProfile) == false)
                {
                    theNV.FBIndex = -1;
                    theNV.SelfDocumentation = JALBERIO.FX.Profiles.LON.Utility.CalculateNVSelfDoc(theNV, oLONProfile);
                }
            }
        }

        /// <summary>
        /// Normalizes the functional block list: it makes sure a key-0 block exists, fixes block
        /// names, removes duplicates, and ensures there are at least two blocks.
        /// </summary>
        private void pCheckFunBlocks(JALBERIO.FX.Profiles.LON.LONProfile oLONProfile)
        {
            bool hasNodeObj = false;
            JALBERIO.FX.Profiles.LON.LONFunctionalBlock theFuncBlock;

            foreach (JALBERIO.Common.Network.LON.ILONFunctionalBlock block in oLONProfile.FunctionalBlocks)
            {
                theFuncBlock = (JALBERIO.FX.Profiles.LON.LONFunctionalBlock)block;
                if (theFuncBlock.Key == 0)
                {
                    hasNodeObj = true;
                    break;
                }
            }
            if (hasNodeObj == false)
            {
                oLONProfile.FunctionalBlocks.Add(new JALBERIO.FX.Profiles.LON.LONFunctionalBlock(0L, "NodeObj"));
            }
            foreach (JALBERIO.Common.Network.LON.ILONFunctionalBlock oFBlock in oLONProfile.FunctionalBlocks)
            {
                theFuncBlock = (JALBERIO.FX.Profiles.LON.LONFunctionalBlock)oFBlock;
                // Key 0 is always renamed "NodeObj" and key 20000 "PrimaryFB"; any other block
                // keeps its name unless that name is blank or whitespace, in which case key 3
                // becomes "FB3".
                switch (theFuncBlock.Key)
                {
                    case 0:
                        theFuncBlock.Name = "NodeObj";
                        continue;
                    case 20000:
                        theFuncBlock.Name = "PrimaryFB";
                        continue;
                    default:
                        if (theFuncBlock.Name.Trim() == "") theFuncBlock.Name = "FB" + theFuncBlock.Key.ToString();
                        continue;
                }
            }

            // Duplicates by key are collected first and removed after the scan, so the list is not
            // changed while it is being enumerated; the first block seen for each key is the one
            // kept.
            System.Collections.Generic.List<long> keyList = new System.Collections.Generic.List<long>();
            System.Collections.Generic.List<JALBERIO.FX.Profiles.LON.LONFunctionalBlock> refList = new System.Collections.Generic.List<JALBERIO.FX.Profiles.LON.LONFunctionalBlock>();
            foreach (JALBERIO.Common.Network.LON.ILONFunctionalBlock oFBlock in oLONProfile.FunctionalBlocks)
            {
                theFuncBlock = (JALBERIO.FX.Profiles.LON.LONFunctionalBlock)oFBlock;
                if (keyList.Contains(theFuncBlock.Key) == true)
                    refList.Add(theFuncBlock);
                else
                    keyList.Add(theFuncBlock.Key);
            }
            foreach (JALBERIO.FX.Profiles.LON.LONFunctionalBlock aFBlock in refList)
            {
                theFuncBlock  = aFBlock;
                oLONProfile.FunctionalBlocks.Remove(theFuncBlock);
            }

            // The same first-wins removal is then applied to names, after the renaming above. Two
            // blocks with different keys but the same name therefore lose the later one.
            System.Collections.Generic.List<string> nameList = new System.Collections.Generic.List<string>();
            refList = new System.Collections.Generic.List<JALBERIO.FX.Profiles.LON.LONFunctionalBlock>();
            foreach (JALBERIO.Common.Network.LON.ILONFunctionalBlock oFBlock in oLONProfile.FunctionalBlocks)
            {
                theFuncBlock = (JALBERIO.FX.Profiles.LON.LONFunctionalBlock)oFBlock;
                if (nameList.Contains(theFuncBlock.Name) == true)
                    refList.Add(theFuncBlock);
                else
                    nameList.Add(theFuncBlock.Name);
            }
            foreach (JALBERIO.FX.Profiles.LON.LONFunctionalBlock aFBlock in refList)
            {
                theFuncBlock = aFBlock;
                oLONProfile.FunctionalBlocks.Remove(theFuncBlock);
            }

            // A profile left with only the node block gets a PrimaryFB with key 20000, so the list
            // has the two entries the NV fallback index relies on.
            if (oLONProfile.FunctionalBlocks.Count < 2)
            {
                oLONProfile.FunctionalBlocks.Add(new JALBERIO.FX.Profiles.LON.LONFunctionalBlock(20000L, "PrimaryFB"));
            }
        }
        #endregion

        /// <summary>
        /// Does nothing when no LON profile can be built, for example when LONProfileStream is
        /// empty. Any failure, including a false result from Write, reaches the caller as an
        /// IOException. The IOException thrown for a false Write is itself caught and wrapped
        /// again.
        /// </summary>
        public void GenerateDocumentation(string networkProfileStream, string LONProfileStream, string fileName)
        {
            JALBERIO.FX.Profiles.NetworkProfile iNetProfile = pLoadProfile(networkProfileStream, LONProfileStream);
            JALBERIO.FX.Profiles.LON.LONProfile llProfile = iNetProfile.ProtocolProfile as JALBERIO.FX.Profiles.LON.LONProfile;

            if (llProfile != null)
            {
                JALBERIO.FX.Profiles.LON.DocumentationBuilder theDocBuilder = new JALBERIO.FX.Profiles.LON.DocumentationBuilder(llProfile, fileName, _measureSystem);
                try
                {
                    if (theDocBuilder.Write() == false)
                        throw new IOException("Documentation File not generated.");
                }
                catch (System.Exception e)
                {
                    throw new IOException("Documentation File not generated: " + e.Message);
                }
            }
        }

        public void GenerateXIF(string networkProfileStream, ref string LONProfileStream, string fileName)
        {
            // The XIF path is kept here because fileName is reused for the CP user file and then
            // for the path returned by the XIF builder.
            string xifFile = fileName;
            JALBERIO.FX.Profiles.NetworkProfile iNetProfile = pLoadProfile(networkProfileStream, LONProfileStream);
            JALBERIO.FX.Profiles.LON.LONProfile theLONProfile = iNetProfile.ProtocolProfile as JALBERIO.FX.Profiles.LON.LONProfile;

            if (theLONProfile != null)
            {
                // The uppercased file name has ".XIF" replaced to form the CP user file, in the same
                // folder. For example, "c:\a\dev.xif" becomes "c:\a\DEV_UCPTS.XML". This CP file has
                // to be written first, because CPUserFile is set from it and the XIF and saved
                // profile both use it.
                fileName = Path.Combine(Path.GetDirectoryName(fileName), Path.GetFileName(fileName).ToUpper().Replace(".XIF", "_UCPTS.XML"));
                new JALBERIO.FX.Profiles.LON.LONFactory().CreateUCPTsBuilder(theLONProfile, (JALBERIO.Common.UoM.eMeasureSystem)_measureSystem).SaveBackwardCompatibility(fileName);
                // Only the part after the last backslash is stored, for example "DEV_UCPTS.XML",
                // so the profile names the CP file without its folder.
                theLONProfile.CPUserFile = fileName.Substring(fileName.LastIndexOf('\\') + 1);

                JALBERIO.FX.Profiles.LON.XifBuilder xBuilder = new JALBERIO.FX.Profiles.LON.XifBuilder(_connections, xifFile, _deviceName);
                // The builder returns the path it wrote, and an empty string is treated as
                // failure.
                fileName = xBuilder.Save(iNetProfile, theLONProfile);

                if (fileName == string.Empty)
                    throw new IOException("XIF File has not been generated.");

                // The profile is serialized again after CPUserFile was set, so the returned stream
                // carries the CP file name. When the builder yields no XML node, the stream
                // becomes "".
                JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem);
                XmlNode xmlLONProfile = theLONProfileBuilder.Save(theLONProfile);
                if (xmlLONProfile != null) LONProfileStream = xmlLONProfile.OuterXml;
                else LONProfileStream = "";
            }
        }

        /// <summary>
        /// Builds the network profile and, when a LON stream is given, attaches the LON profile and
        /// runs a full synchronization. The documentation and XIF generators therefore work on a
        /// profile that matches the current network points.
        /// </summary>
        private JALBERIO.FX.Profiles.NetworkProfile pLoadProfile(string networkProfileStream, string LONProfileStream)
        {
            JALBERIO.FX.Profiles.LON.LONProfileBuilder theLONProfileBuilder = new JALBERIO.FX.Profiles.LON.LONProfileBuilder(JALBERIO.FX.Types.TypeBuilderEx.GetInstance(_connections.SNVTFile), _measureSystem);
            JALBERIO.FX.Profiles.NetworkProfile iNetProfile = null;
            iNetProfile = pCreateNetworkProfile(networkProfileStream);

            if (LONProfileStream != "")
            {
                JALBERIO.FX.Profiles.LON.LONProfile profile = (JALBERIO.FX.Profiles.LON.LONProfile)pCreateLONProfile(iNetProfile, LONProfileStream);
                iNetProfile.ProtocolProfile = profile;
                Syncronizer theSyncronizer = null;
                if (iNetProfile.ProtocolProfile != null)
                {
                    theSyncronizer = Syncronizer.CreateInstance(iNetProfile, (JALBERIO.FX.Profiles.LON.LONProfile)iNetProfile.ProtocolProfile);
                    theSyncronizer.SyncronizeAll(_measureSystem);
                    theSyncronizer = null;
                }
            }
            return iNetProfile;
        }
    }
}
