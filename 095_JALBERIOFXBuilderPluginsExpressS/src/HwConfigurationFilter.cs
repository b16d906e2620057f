/*
 * Filters device/IOM pairings by whether they can serve the analog I/O setups and channel counts
 * of the application's first device application. Each analog setup must be supported by the
 * device's own channels or, failing that, by a channel of one of the pairing's IOMs. Setups that
 * only an IOM can take become ExternalSetupInfo entries, one per instance, which
 * ValidateNumberOfChannels and CalculateIOMChannels then read. ExecuteFiltering also removes, at
 * the end, same-device pairings that carry more IOMs including all those of a passing pairing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;
using JALBERIO.FXBuilder.Plugins.Express.Server.Filters;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class HwConfigurationFilter : AbstractDeviceFilter
    {
        /// <summary>
        /// One instance of a setup that an IOM channel must serve. pValidateChannelsSetup sets
        /// direction, channel type and Id (the setup's SetupID) and leaves TargetDevice unset.
        /// </summary>
        public struct ExternalSetupInfo
        {
            public eChannelType ChannelType;
            public eChannelDirection ChannelDirection;
            public Int32 Id;
            public Object TargetDevice;
        }

        ExpressContext m_Context;
        /// <summary>
        /// Pairings to drop at the end of ExecuteFiltering; it is recreated on each call so results
        /// of an earlier run do not carry over.
        /// </summary>
        private ObservableSet<DeviceIOMCouple> m_higherCostSet;

        public HwConfigurationFilter(ExpressContext oContext)
        {
            m_Context = oContext;
            m_higherCostSet = new ObservableSet<DeviceIOMCouple>();
        }

        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> ExecuteFiltering(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, IApplication oApplication)
        {

            // Only the first device application is checked, so the application needs at least one.
            IDeviceApplication app = oApplication.DeviceApplications[0];
            IContainerElementStatistics oInfo = ((IContainerElement)app).Statistics as IContainerElementStatistics;
            List<DeviceIOMCouple> outList = new List<DeviceIOMCouple>();
            
            m_higherCostSet = new ObservableSet<DeviceIOMCouple>();

            foreach (DeviceIOMCouple oDevIOM in inputList)
            {

                // A fresh list per pairing: the setup check fills it, and the channel count check
                // and CalculateIOMChannels read it.
                List<ExternalSetupInfo> setupToIOMSet = new List<ExternalSetupInfo>();

                // Because of &&, channel counts are validated, and their exclusion reasons
                // recorded, only when the setup check passed.
                if (_filterChannelsSetup(oDevIOM, oInfo, setupToIOMSet) &&
                    _filterNumberOfChannels(oDevIOM, setupToIOMSet, true))
                {
                    if (oDevIOM.NumberOfIOM > 0)
                        oDevIOM.CalculateIOMChannels(oInfo, m_Context, setupToIOMSet);

                    outList.Add(oDevIOM);

                    // Pairings collected here are removed only after the loop, so one that passes
                    // later in the loop is still dropped.
                    pAddHigherCostDevicesIOM(m_higherCostSet, inputList, oDevIOM);
                }
            }

            // Removal is silent: these pairings get no ExcludeDevice reason, and List.Remove skips
            // entries that are not in outList.
            foreach (var devIOM in m_higherCostSet)
                outList.Remove(devIOM);

            return new ReadOnlyList<DeviceIOMCouple>(outList);
        }

        /// <summary>
        /// Runs the same two checks for a single pairing, without computing IOM channels or
        /// removing higher-cost pairings.
        /// </summary>
        public override bool CheckDevice(DeviceIOMCouple oDevIOM, IApplication oApplication, bool stopAtFirstError)
        {
            bool result = false;
            IDeviceApplication app = oApplication.DeviceApplications[0];
            IContainerElementStatistics oInfo = ((IContainerElement)app).Statistics as IContainerElementStatistics;

            List<ExternalSetupInfo> setupToIOMSet = new List<ExternalSetupInfo>();


            // With stopAtFirstError, the channel count check is skipped once the setup check
            // fails. Otherwise both run, so every reason is reported, and the count check sees
            // whatever IOM setups the setup check added before it failed.
            if (stopAtFirstError)
                result = (_filterChannelsSetup(oDevIOM, oInfo, setupToIOMSet) &&
                         _filterNumberOfChannels(oDevIOM, setupToIOMSet, stopAtFirstError));
            else
            {
                bool b1 = _filterChannelsSetup(oDevIOM, oInfo, setupToIOMSet);
                bool b2 = _filterNumberOfChannels(oDevIOM, setupToIOMSet, stopAtFirstError);
                result = b1 && b2;
            }
            return result;

        }




		/// <summary>
		/// Returns true when every setup in appSetupList is supported in this direction by the
		/// device's analog channels or by an IOM channel. It adds one ExternalSetupInfo per
		/// instance of each IOM-served setup, and on failure writes the unsupported SetupValues to
		/// sErrMessage. supportedSetups collects the setups the device's own channels do not
		/// support. Example: S1 served by the device and S2 with two instances served by an IOM
		/// give true and two S2 entries. Adding an S3 that nothing serves gives false and "I/O
		/// setup not supported:S3 ".
		/// </summary>
		private bool pValidateChannelsSetup(DeviceIOMCouple oDevIOM, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IHwObjectSetupInfo> appSetupList, eChannelDirection direction, 
			List<ExternalSetupInfo> setupToIOMSet, ref string sErrMessage)
		{
			
			bool result=true;
			string sInvalidSetup="";
			IDevice dev=oDevIOM.FxDevice;


            var supportedSetups = new List<IHwObjectSetupInfo>();

            var candidates = new ObservableSet<IHwObjectSetupInfo>();

            foreach (IHwObjectSetupInfo hwObj in appSetupList)
			{
                if (!pCheckSetupSupporting(hwObj, dev.SupportedChannels, direction, eChannelType.Analog))
                {
                    supportedSetups.Add(hwObj);
                }
			}
            
                    

            // A setup the device cannot serve fails the check unless an IOM takes it; with no such
            // setup, result stays true and no message is written.
            if (supportedSetups.Count > 0)
            {

                result = false;
               
				// With IOMs, each leftover setup is tested against every IOM's channels; with IOMs
				// null, all of them are reported as unsupported.
				if (oDevIOM.IOMs != null)
				{
                    // IOM channels are matched as EXTERNAL_ANALOG_1 for inputs and Analog for
                    // outputs.
                    var channelType = eChannelType.Analog;

                    if(direction == eChannelDirection.Input)
                        channelType = eChannelType.EXTERNAL_ANALOG_1;

					
					foreach (IHwObjectSetupInfo hwObj in supportedSetups)
                    {
                        foreach (IOMApplicationModel iom in oDevIOM.IOMs)
                        {
                        	
                            if (pCheckSetupSupporting(hwObj, iom.SupportedIOMChannels, direction,channelType))
                            {
                                candidates.Add(hwObj);
                            }
                        }
						
					}

                    // Setups that an IOM supports leave the unsupported list, and each of their
                    // instances is recorded; a setup with NumOfInstances 3 adds three identical
                    // entries.
                    foreach (IHwObjectSetupInfo setup in candidates)
                    {
                        supportedSetups.Remove(setup);

                        if (setupToIOMSet != null)
                        {
                            for (int i = 0; i < setup.NumOfInstances; ++i)
                            {
                                var data = new ExternalSetupInfo();
                                data.ChannelDirection = direction;
                                data.ChannelType = channelType;
                                data.Id = setup.SetupID;

                                setupToIOMSet.Add(data);
                            }
                        }
                    }


                    // Only setups that no IOM supports remain here; if none remain, this direction
                    // passes.
                    if (supportedSetups.Count > 0)
                    {
                        foreach (IHwObjectSetupInfo hwObj in supportedSetups)
                        {
                            sInvalidSetup = sInvalidSetup + hwObj.SetupValue.ToString() + " ";
                        }

                    }
                    else
                        return result = true;

                }
				else
				{
                    foreach (IHwObjectSetupInfo hwObj in supportedSetups)
					{
						sInvalidSetup = sInvalidSetup + hwObj.SetupValue.ToString() + " ";
					}
				}
			}
			if (!result)
			{
				sErrMessage="I/O setup not supported:"+sInvalidSetup;
			}

            return result;
		}	


        /// <summary>
        /// True when at least one channel with the given direction and type lists an analog
        /// external device type whose FwId, as an int, equals the setup's SetupID. Non-analog types
        /// are ignored. The break leaves only the inner loop, and result stays true afterwards.
        /// </summary>
        private bool pCheckSetupSupporting(IHwObjectSetupInfo hwObjSetup, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels, eChannelDirection direction, eChannelType channelType)
        {
            bool result = false;
            foreach (IChannel channel in oChannels)
            {
                if (channel.ChannelDirection == direction && channel.ChannelType == channelType)
                {
                    foreach (IExternalDeviceType supO in channel.SupportedExternalDeviceTypes)
                    {
                        IAnalogExternalDeviceType supportedObj = supO as IAnalogExternalDeviceType;
                        if (supportedObj != null && (int)supportedObj.FwId == hwObjSetup.SetupID)
                        {
                            result = true;
                            break;
                        }
                    }
                }
            }
            return result;
        }
		
        /// <summary>
        /// Adds to higherCostList the pairings of the same device object (compared with ==) that
        /// have more IOMs than currentDeviceIOM and contain each of its IOMs. Example: if the
        /// current pairing has IOM X, a pairing with X and Y is added but one with Y and Z is not.
        /// If the current pairing has no IOMs, every pairing of that device with at least one IOM
        /// is added.
        /// </summary>
        private void pAddHigherCostDevicesIOM(ObservableSet<DeviceIOMCouple> higherCostList, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> inputList, DeviceIOMCouple currentDeviceIOM)
        {
         JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DeviceIOMCouple> higherCost = inputList.FindAll(d => d.FxDevice == currentDeviceIOM.FxDevice && d.NumberOfIOM > currentDeviceIOM.NumberOfIOM);

         List<DeviceIOMCouple> matchList = new List<DeviceIOMCouple>(higherCost);

         if (currentDeviceIOM.NumberOfIOM > 0)
         {
             foreach (DeviceIOMCouple devIOMHigher in higherCost)
             {
                 foreach (IOMApplicationModel iomModel in currentDeviceIOM.IOMs)
                 {
                     if (!devIOMHigher.IOMs.Contains(iomModel))
                     {
                         matchList.Remove(devIOMHigher);
                     }
                 }
             }
         }
            higherCostList.AddRange(matchList);
        }


         /// <summary>
         /// Turns the flag set returned by ValidateNumberOfChannels into exclusion reasons, testing
         /// flags in a fixed order: Fixed_AI, Fixed_AO, Fixed_DI, Fixed_DO, AI, AO, DI, DO, UI,
         /// ExternalAO. With stopAtFirstError it returns at the first set flag; otherwise it
         /// reports them all. Example: with AI and DO set, stopping gives only the AI reason, and
         /// not stopping gives both.
         /// </summary>
         private bool _filterNumberOfChannels(DeviceIOMCouple oDevIOM, List<ExternalSetupInfo> setupToIOMSet, bool stopAtFirstError)
        {
            bool result = true;
            string reason = "";
            DeviceIOMCouple.eValidationIOError errorCode = oDevIOM.ValidateNumberOfChannels(m_Context,setupToIOMSet);
            
            if (errorCode != DeviceIOMCouple.eValidationIOError.None)
            {
                // Each test requires every bit of the flag to be set in errorCode.
                if ((errorCode & DeviceIOMCouple.eValidationIOError.Fixed_AI) == DeviceIOMCouple.eValidationIOError.Fixed_AI)
                {
                    result = false;
                    // Messages for the fixed limits quote the device's own channel counts, and the
                    // other messages quote the pairing's.
                    reason = "AI non-moveable limit exceeded: " + oDevIOM.FxDevice.NumberOfAIChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.Fixed_AO) == DeviceIOMCouple.eValidationIOError.Fixed_AO)
                {
                    result = false;
                    reason = "AO non-moveable limit exceeded: " + oDevIOM.FxDevice.NumberOfAOChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.Fixed_DI) == DeviceIOMCouple.eValidationIOError.Fixed_DI)
                {
                    result = false;
                    reason = "DI limit exceeded: " + oDevIOM.FxDevice.NumberOfDIChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.Fixed_DO) == DeviceIOMCouple.eValidationIOError.Fixed_DO)
                {
                    result = false;
                    reason = "DO limit exceeded: " + oDevIOM.FxDevice.NumberOfDOChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.AI) == DeviceIOMCouple.eValidationIOError.AI)
                {
                    result = false;
                    reason = "AI limit exceeded: "+oDevIOM.MaxNumberOfAIChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.AO) == DeviceIOMCouple.eValidationIOError.AO)
                {
                    result = false;
                    reason = "AO limit exceeded: " + oDevIOM.NumberOfAOChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.DI) == DeviceIOMCouple.eValidationIOError.DI)
                {
                    result = false;
                    reason = "DI limit exceeded: " + oDevIOM.MaxNumberOfDIChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.DO) == DeviceIOMCouple.eValidationIOError.DO)
                {
                    result = false;
                    reason = "DO limit exceeded: " + oDevIOM.NumberOfDOChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.UI) == DeviceIOMCouple.eValidationIOError.UI)
                {
                    result = false;

                    // A UI flag makes the check fail in any case, but a reason is recorded only
                    // when NumberOfPureUIChannels is above zero.
                    if(oDevIOM.NumberOfPureUIChannels>0)
                    {
                        reason = "IOM limit exceeded: " + oDevIOM.NumberOfPureUIChannels;
                        ExcludeDevice(oDevIOM, reason);
                    }
                    if (stopAtFirstError)
                        return result;
                }

                if ((errorCode & DeviceIOMCouple.eValidationIOError.ExternalAO) == DeviceIOMCouple.eValidationIOError.ExternalAO)
                {
                    result = false;
                    reason = "IOM AO limit exceeded: " + oDevIOM.NumberOfIomAOChannels;
                    ExcludeDevice(oDevIOM, reason);
                    if (stopAtFirstError)
                        return result;
                }
            }

            return result;
        }

        /// <summary>
        /// Validates analog input setups, then output setups only if the inputs pass, so one
        /// direction's message is reported through a single ExcludeDevice call. Both directions add
        /// to the same setupToIOMSet.
        /// </summary>
        private bool _filterChannelsSetup(DeviceIOMCouple oDevIOM, IContainerElementStatistics info, List<ExternalSetupInfo> setupToIOMSet)
        {
            
            string reason = "";
            
            bool result;

            result = pValidateChannelsSetup(oDevIOM, info.AIChannelSetup, eChannelDirection.Input, setupToIOMSet , ref reason);

			if (result)
			{
                result = pValidateChannelsSetup(oDevIOM, info.AOChannelSetup, eChannelDirection.Output, setupToIOMSet, ref reason);
			}

			if (!result)
			{
                ExcludeDevice(oDevIOM, reason);
			}

			return result;
        }

    }
}
