/*
 * Exercises the device factory against the device data copied into the test output's Data folder.
 * Each test goes through Factory, which resets DBConnections to that folder and then gets
 * IDeviceFactory from FactoryRepository. From one device and firmware version the tests check
 * channels, hardware ports, enum tables, services, resources, and trend and event limits. Further
 * tests cover the template's firmware list, the IOM repository's configuration check and the
 * gateway database with its N2 and Sys91 points and bindings.
 */
using System;
using System.IO;
using System.Linq;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.FX.Devices;
using Xunit;

namespace Devices.Tests
{
    public class DevicesTests
    {
        /// <summary>
        /// The connection is set up before the factory is fetched so the factory reads this
        /// folder's data. Every test calls this, so no test relies on another having run first.
        /// </summary>
        static IDeviceFactory Factory()
        {
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(DevicesTests).Assembly.Location), "Data"));
            return FactoryRepository.GetFactory<IDeviceFactory>();
        }

        [Fact]
        public void DeviceFactoryBuildsTheShippedFX15WithItsChannelsPortsAndSetup()
        {
            IDevice dev = Factory().CreateDevice("FX15", "V2_0");

            // Both sides list name, firmware version, family ID, device type, object limit,
            // gateway support and XtXp support in the same order, so one failure shows the whole
            // row.
            Assert.Equal(new object[] { "FX15", "V2_0", "0401", eDeviceType.L, 120, true, false },
                new object[] { dev.Name, dev.FWVersion, dev.FamilyId, dev.DeviceType, dev.MaxNumObjects, dev.SupportsGateway, dev.SupportsXtXp });
            // The counts are in AI, AO, DI, DO order, the same four the template reports later as
            // "4 AI", "2 AO", "4 DI", "3 DO".
            Assert.Equal(new[] { 4, 2, 4, 3 },
                new[] { dev.NumberOfAIChannels, dev.NumberOfAOChannels, dev.NumberOfDIChannels, dev.NumberOfDOChannels });

            // Analog inputs offer the external devices whose firmware IDs AISetup lists.
            IChannel ai2 = dev.SupportedChannels.First(c => c.Description == "AI2");
            // AI2 is channel 2 but pin 3, so channel and pin numbers must not be treated as equal.
            Assert.Equal(new object[] { 2, 3, eChannelDirection.Input },
                new object[] { ai2.ChannelNumber, ai2.PINNumber, ai2.ChannelDirection });
            Assert.Equal(new[] { 1, 2, 3, 4 }, ai2.SupportedExternalDeviceTypes.Select(t => t.Id));
            Assert.Empty(dev.SupportedChannels.First(c => c.Description == "DI1").SupportedExternalDeviceTypes);

            // A port value "number:signal;signal" splits into the channel number and the signal IDs.
            HWPort ai1 = ((Device)dev).HWPorts.First(p => p.Name == "AI1");
            // AI1 gives channel 1, pin 1 and signal IDs 1, 3 and 4 joined with commas. DO3 has no
            // signals and yields an empty list.
            Assert.Equal(new object[] { (short)1, (short)1, "1,3,4" },
                new object[] { ai1.NumChannel, ai1.NumPin, string.Join(",", ai1.SignalTypeIDs) });
            Assert.Empty(((Device)dev).HWPorts.First(p => p.Name == "DO3").SignalTypeIDs);

            // Each channel and setup table becomes an enum: the element names with the number before ':'.
            Assert.Equal(new[] { "AI1=1", "AI2=2", "AI3=3", "AI4=4" },
                ((IEnumType)dev.HardwareEnumTypeList.First()).States.Select(st => st.Name + "=" + st.Value));
            // The first enum is the AI channel table; the device has six enum tables in all.
            Assert.Equal(6, dev.HardwareEnumTypeList.Count());

            Assert.True(((Device)dev).IsTypeSupported("105"));
            Assert.False(((Device)dev).IsTypeSupported("40050"));
            Assert.Equal(eFXDisplayMode.Local, dev.GetDisplay(eFXDisplayMode.Local, "MainDisplay", "V2_0").Mode);
        }

        [Fact]
        public void DeviceFactoryReadsServicesResourcesTrendsAndEventsOfTheFirmwareVersion()
        {
            IDevice dev = Factory().CreateDevice("FX15", "V2_0");

            IServices services = dev.SupportedServices;
            // Services come back in the order F3, F4, F6 and can also be indexed by eServiceType.
            // The SMS entry is F4, with its location, service center and a retry count of 3.
            Assert.Equal(new[] { "F3", "F4", "F6" }, services.Select(s => s.Id));
            ISMSService sms = (ISMSService)services[eServiceType.Sms];
            Assert.Equal(new object[] { "F4", "Phone number", "Service center", "3" },
                new object[] { sms.Id, sms.Location.Name, sms.ServiceCenter.Name, sms.NumberOfRetries.Value.ToString() });
            Assert.Equal("Mail server", ((IMailService)services[eServiceType.Email]).Location.Name);

            IModemResource modem = (IModemResource)dev.SupportedHwResources[eResourceType.Modem];
            // ExportID is a float (1 for the modem, 3 for RS232), and parameter values are
            // compared through their string form.
            Assert.Equal(new object[] { 1f, "ATZ", "Card PIN" },
                new object[] { ((HwResource)modem).ExportID, modem.InitString.Value.ToString(), modem.CardPin.Name });
            IRS232Resource rs232 = (IRS232Resource)dev.SupportedHwResources[eResourceType.RS232];
            Assert.Equal(new object[] { 3f, "3", "Parity" },
                new object[] { ((HwResource)rs232).ExportID, rs232.BaudRate.Value.ToString(), rs232.Parity.Name });

            // The trend limits (8 trends, sample period 0 to 65534) are checked apart from
            // TrendSamplePeriod, which is 15.
            Assert.Equal(new[] { 8, 0, 65534 },
                new[] { dev.TrendsConfiguration.MaxTrendsNum, dev.TrendsConfiguration.MinSamplePeriodValue, dev.TrendsConfiguration.MaxSamplePeriodValue });
            Assert.Equal(15, ((Device)dev).TrendSamplePeriod);
            // Device-level MaxNumEvents (32) and MaxNumTrends (8) match
            // EventsConfiguration.MaxEventsNumber and TrendsConfiguration.MaxTrendsNum.
            Assert.Equal(new object[] { 32, 16, true, 32, 8 },
                new object[] { dev.EventsConfiguration.MaxEventsNumber, dev.EventsConfiguration.MaxEventsToDisplay,
                    dev.EventsConfiguration.AckManagement, dev.MaxNumEvents, dev.MaxNumTrends });
            Assert.Equal(new[] { "Date and time", "Event name", "Event state" }, dev.DefaultNotificationTags.Select(t => t.ToolName));
        }

        [Fact]
        public void DeviceFactoryListsTheFirmwareVersionsAndChannelsOfTheTemplate()
        {
            IDeviceTemplate template = Factory().CreateDeviceTemplate("FX15");

            Assert.Equal(new[] { "V2_0" }, template.SupportedFWVersions.Select(v => v.Code));
            Assert.Equal(new[] { "4 AI", "2 AO", "4 DI", "3 DO" }, template.Channels);
        }

        [Fact]
        public void IOMRepositoryCountsTheModuleChannelsByKindAndValidatesAConfiguration()
        {
            IIOMModel xm07 = Factory().CreateIOMRepository().SupportedIOMs.Single();

            Assert.Equal(new object[] { "XM07", "1.0", 4, 0, 0, 4 },
                new object[] { xm07.Model, xm07.FwVersion, xm07.NumberOfUniversalInputs, xm07.NumberOfDigitalInput,
                    xm07.NumberOfAnalogOutput, xm07.NumberOfDigitalOutput });
            // Digital inputs may take the universal inputs the analog ones leave free.
            Assert.True(xm07.Validate(2, 2, 0, 4));
            Assert.False(xm07.Validate(2, 3, 0, 0));
            Assert.False(xm07.Validate(0, 0, 0, 5));
            // The IOM repository maps an application object type to its IOM object, here O_IOM_ID.
            Assert.Equal("O_IOM_ID", xm07.GetIOMEquivalentObject("O_average_ID").SwId);
        }

        [Fact]
        public void GatewayDBaseGivesTheMasterClassAndTheN2PointGetsItsAttributesAndBindings()
        {
            IDeviceFactory factory = Factory();
            IGatewayDBase db = factory.CreateGatewayDBase();
            // The master class depends on both device and firmware version: "1" for one pair, "2"
            // for the other.
            Assert.Equal(new object[] { "1", "2", 32, "1" },
                new object[] { db.GetMasterDeviceClass("FX15", "V2_0"), db.GetMasterDeviceClass("FX07", "3.1"), db.InputLimit,
                    db.GetDefaultWriteCommand("1", "3", "FX15", "V2_0") });

            IGatewayDevice gw = factory.CreateN2GatewayDevice("k1", "VAV1", "FX15", "V2_0");
            // The point's attributes and bindings are built from the gateway database when it is
            // created.
            IGatewayDevPoint point = factory.CreateGatewayPoint(gw, "AI1", "Room temperature", "0", "1");

            // The disabled object configuration attribute is left out.
            Assert.Equal(new[] { "AI1_STAT", "AI1_AV", "AI1_LA" }, point.Attributes.Select(a => a.ShortName));
            IGatewayDevAttribute av = point.Attributes[1];
            Assert.Equal("105", av.SNVTType);
            // Write-as-override is offered to the FXB class only, so the FX15 input binding keeps the default override.
            IGatewayDevAttribBinding input = av.GetBinding(eBindingType.IN);
            // The input binding holds the Override command with reference "1,0,3" and is not
            // selected; Override and None are its only choices.
            Assert.Equal(new object[] { "Override", "1,0,3", false }, new object[] { input.N2Cmd.Description, input.Reference, input.Selected });
            Assert.Equal(new[] { "Override", "None" }, input.SupportedN2Commands.Select(c => c.Description));
            // The output binding offers only on-demand read, and the attribute binding defaults to
            // Ignore.
            Assert.Equal("On demand read", av.GetBinding(eBindingType.OUT).SupportedN2Commands.Single().Description);
            Assert.Equal("Ignore", av.GetBinding(eBindingType.ATT).N2Cmd.Description);
        }

        [Fact]
        public void Sys91GatewayDeviceTakesItsPointsFromTheModulesOfItsSubType()
        {
            IGatewayDevice gw = Factory().CreateSys91GatewayDevice("DX", "k2", "DX1");

            // The points come from the modules of the DX subtype, in module order.
            Assert.Equal(new[] { "AI1", "AI2", "AO1", "DO" }, gw.Points.Select(p => p.ShortName));
            IGatewayDevPoint ai1 = gw.Points[0];
            Assert.Equal(new[] { "AI1_AI", "AI1_HIL", "AI1_LOL" }, ai1.Attributes.Select(a => a.ShortName));
            // Only "DW" items are display writable; the reference is kind, module address and offset.
            Assert.Equal(new[] { false, true, false }, ai1.Attributes.Select(a => a.IsDisplayWritable));
            Assert.Equal("2,32,6", ai1.Attributes[1].GetBinding(eBindingType.ATT).Reference);
            // The first attribute's output binding is selected from the start.
            Assert.True(ai1.Attributes[0].GetBinding(eBindingType.OUT).Selected);
        }
    }
}
