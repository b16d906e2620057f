/*
 * Exercises BACnetProfileManager against a small AHU application that the tests assemble in code.
 * The tests cover creating, synchronizing, loading and updating BACnet profiles, building the
 * items supplier, and writing profile documentation. Every test must call Application() first,
 * because it opens the data connections, builds the application and fills the three fields that
 * the tests link to by key or compare with. A profile object is tied to an application item by
 * writing the item's key into its PresentValue before Synchronize or Load resolves it. Objects
 * whose key is unknown, or whose item does not suit the object type, are dropped.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.BACnet.Core;
using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Applications;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Objects.Items;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Utilities.Collections.Generics;
using Xunit;

namespace BACnetProfiles.Tests
{
    public class BACnetProfileManagerTests
    {
        /// <summary>
        /// Supply temperature output with key "I1". Each call to Application() creates it anew.
        /// </summary>
        INetworkItem m_temp;
        /// <summary>
        /// HVAC mode input in permanent storage with key "I2". The multi-state test expects 11
        /// states on its type, which is why a binary value on it is dropped.
        /// </summary>
        INetworkItem m_mode;
        /// <summary>
        /// Logic event on the mode, with acknowledgement required and export index 7. The event
        /// enrollment test expects these back as its notification class and its event id.
        /// </summary>
        ILogicEvent m_event;

        /// <summary>
        /// An AHU application on an FX15: a supply temperature output, a permanent HVAC mode and
        /// an event on the mode, put together through the application factory as the .apd loader
        /// builds the application it synchronizes the BACnet profile with.
        /// </summary>
        IApplication Application()
        {
            // Opened before any factory is used, from the Data folder beside the test assembly.
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(BACnetProfileManagerTests).Assembly.Location), "Data"));
            IProfileFactory profiles = FactoryRepository.GetFactory<IProfileFactory>();
            INetworkProfile netProfile = profiles.CreateNetworkProfile();
            // Keys are assigned by hand here; profile objects refer to these items only through
            // these key strings.
            m_temp = profiles.CreateNetworkItem(eStorageType.Volatile, "nvoSupplyTemp", TypeBuilder.GetInstance().Build("105"), eDirection.Output);
            m_temp.Key = "I1";
            m_mode = profiles.CreateNetworkItem(eStorageType.Permanent, "nciHvacMode", TypeBuilder.GetInstance().Build("108"), eDirection.Input);
            m_mode.Key = "I2";
            netProfile.AddItem(m_temp);
            netProfile.AddItem(m_mode);

            IApplicationFactory apps = FactoryRepository.GetFactory<IApplicationFactory>();
            // The name "AHU" and the model "FX15" given here are what synchronizing copies into
            // the device object.
            IApplication app = apps.CreateApplication(apps.CreateHeader("AHU", "", "", "", "", "", "", eMeasureSystem.SI, "FX15", "V2_0", "", "", ""));
            app.LoadProfile(netProfile);
            IDeviceApplication devApp = apps.CreateDeviceApplication("D1", "", "", FactoryRepository.GetFactory<IDeviceFactory>().CreateDevice("FX15", "V2_0"));
            app.DeviceApplications.Add(devApp);
            // Created on the mode item; SendUI, AckRequired and ExportIndex feed the notification
            // class and the EventId of an event enrollment.
            m_event = FactoryRepository.GetFactory<IEventFactory>().CreateLogicEvent("HeatingMode", m_mode, true);
            m_event.SendUI = true;
            m_event.AckRequired = true;
            m_event.ExportIndex = 7;
            devApp.LoadEvents(new List<IEvent> { m_event });
            return app;
        }

        /// <summary>
        /// Creates an object of the given type through the manager and adds it to the profile.
        /// Unless presentValue is null, it is then written into PresentValue, where it is read as
        /// the key of the item to link. A device object passes null.
        /// </summary>
        static IFXBACnetObject Add(IBACnetProfileManager manager, IBACnetProfile profile, eBACnetObjectTypes type, string presentValue)
        {
            IFXBACnetObject obj = profile.AddObject(manager.CreateObject(type));
            if (presentValue != null)
                obj.GetPropertyById(eBACnetPropertyIdentifier.PresentValue).Value.Value = presentValue;
            return obj;
        }

        /// <summary>
        /// Returns the string held in a property's value, which is the form every assertion below
        /// compares.
        /// </summary>
        static string Value(IFXBACnetObject obj, eBACnetPropertyIdentifier id)
        {
            return obj.GetPropertyById(id).Value.Value;
        }

        [Fact]
        public void ManagerCreatesAProfileAndSynchronizesItWithTheApplication()
        {
            IApplication app = Application();
            IBACnetProfileManager manager = new BACnetProfileManager();
            // The template list must offer multi-state values as makeable before the test adds
            // one.
            Assert.Contains(manager.GetObjsTemplate, t => t.Type == eBACnetObjectTypes.MSV && t.Makeable);

            IBACnetProfile profile = manager.Create(eMeasureSystem.SI);
            // No key is given: synchronizing fills the device object from the application instead.
            IFXBACnetObject device = Add(manager, profile, eBACnetObjectTypes.Device, null);
            IFXBACnetObject av = Add(manager, profile, eBACnetObjectTypes.AV, "I1");
            IFXBACnetObject msv = Add(manager, profile, eBACnetObjectTypes.MSV, "I2");
            // A binary value needs an item with two states at most; one on an unknown key is dropped.
            Add(manager, profile, eBACnetObjectTypes.BV, "I2");
            Add(manager, profile, eBACnetObjectTypes.AV, "I9");

            profile.Synchronize(app);

            // Of the five objects added, only the device, the first analog value and the
            // multi-state value remain, in their original order, and two File objects follow them.
            Assert.Equal(new[] { eBACnetObjectTypes.Device, eBACnetObjectTypes.AV, eBACnetObjectTypes.MSV, eBACnetObjectTypes.File, eBACnetObjectTypes.File },
                profile.FXBACnetObjs.Select(o => o.Type).ToArray());
            Assert.Equal("AHU", device.Name);
            Assert.Equal("FX15", Value(device, eBACnetPropertyIdentifier.ModelName));

            Assert.Equal(m_temp.Key, ((IFXBACnetItemProperty)av.GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item.Key);
            // With no default given, RelinquishDefault holds float.NaN as text, formatted in the
            // current culture.
            Assert.Equal(float.NaN.ToString(), Value(av, eBACnetPropertyIdentifier.RelinquishDefault));
            // Only the lower and upper limits of COV_Increment are checked, not its value.
            Assert.Equal(new[] { "-273.17", "327.66" }, new[] { av.GetPropertyById(eBACnetPropertyIdentifier.COV_Increment).Value.Min, av.GetPropertyById(eBACnetPropertyIdentifier.COV_Increment).Value.Max });
            Assert.Equal("62", Value(av, eBACnetPropertyIdentifier.Units));

            IFXBACnetStatesProperty texts = (IFXBACnetStatesProperty)msv.GetPropertyById(eBACnetPropertyIdentifier.StateText);
            // The state texts copy the names of the mode's enumeration states in the same order,
            // and NumberOfStates counts them: 11.
            Assert.Equal(((IEnumType)m_mode.Type).States.Cast<IState>().Select(s => s.Name).ToArray(), texts.States.Select(s => s.Name).ToArray());
            Assert.Equal("11", Value(msv, eBACnetPropertyIdentifier.NumberOfStates));

            IFXBACnetObject[] files = profile.FXBACnetObjs.Where(o => o.Type == eBACnetObjectTypes.File).ToArray();
            // The two file objects are the application and its zipped form, with identifiers 2 and
            // 3 in that order.
            Assert.Equal(new[] { eBACnetFileId.Application.ToString(), eBACnetFileId.ZippedApplication.ToString() }, files.Select(f => Value(f, eBACnetPropertyIdentifier.FileType)).ToArray());
            Assert.Equal(new[] { 2, 3 }, files.Select(f => f.Identifier).ToArray());

            // The application's network profile files it as its BACnet profile.
            app.NetworkProfile.SetProtocolProfile(profile);
            Assert.Same(profile, app.NetworkProfile.GetProtocolProfile(eProtocolProfiles.BACnet));

            // Synchronizing again keeps one pair of file objects.
            profile.Synchronize(app);
            // The list is still Device, AV, MSV and two File objects, so the file pair is not
            // appended a second time.
            Assert.Equal(5, profile.FXBACnetObjs.Count);
        }

        /// <summary>
        /// A binary input object (2003) whose effective logic output feeds the supply temperature
        /// and whose polarity input is fed by the HVAC mode: its BACnet item takes the polarity
        /// from the item on that input.
        /// </summary>
        [Fact]
        public void ABinaryInputTakesItsPolarityFromTheItemOnItsPolarityInput()
        {
            // Application() fills m_mode and m_temp, which the wiring below uses.
            IApplication app = Application();
            ObjectItemList<IInput> inputs = new ObjectItemList<IInput>();
            ObjectItemList<IOutput> outputs = new ObjectItemList<IOutput>();
            Attributes attributes = new Attributes();
            // Three inputs, outputs and attributes of type "95" are created so that index 2 exists
            // on each list.
            for (int i = 0; i < 3; i++)
            {
                inputs.Add(new Input("In" + i, true, "95", false));
                outputs.Add(new Output("Out" + i, TypeBuilder.GetInstance().Build("95"), true));
                attributes.Add(new StandardAttribute("Att" + i, TypeBuilder.GetInstance().Build("95")));
            }
            NativeObject bi = new NativeObject("BI", "", "O_BI_ID", "Inputs", 2003);
            bi.AttachProfile(new ObjectProfile(inputs, outputs, attributes));
            ((Input)inputs[2]).Source = (ISource)m_mode;
            ((Output)outputs[2]).Targets.Add((ITarget)m_temp);
            ((DeviceApplication)app.DeviceApplications[0]).AddInternalObject(bi);

            // Built from the whole application, which now includes the binary input among its
            // internal objects.
            IBACnetItemsSupplier supplier = ((IBACnetProfileManager)new BACnetProfileManager()).BuildItemsSupplier(app);

            // Items are looked up by key. The supply temperature item carries the binary input's
            // object info because the binary input's output feeds it.
            IFXBIObjectInfo info = (IFXBIObjectInfo)((IFXBACnetItemExt)supplier.FXBACnetItems[m_temp.Key]).ObjectInfo;
            Assert.Equal(m_mode.Key, info.RefPolarityKey);
        }

        /// <summary>
        /// An event enrollment on an event's multi-state value gets the notification class of the
        /// event's acknowledgement mode, created on first need.
        /// </summary>
        [Fact]
        public void EventEnrollmentGetsTheNotificationClassOfItsAcknowledgement()
        {
            IApplication app = Application();
            IBACnetProfileManager manager = new BACnetProfileManager();
            IBACnetProfile profile = manager.Create(eMeasureSystem.SI);
            Add(manager, profile, eBACnetObjectTypes.Device, null);
            // The multi-state value is linked by the event's key rather than by an item key.
            IFXBACnetObject msv = Add(manager, profile, eBACnetObjectTypes.MSV, m_event.EventKey);
            IFXBACnetObject ee = Add(manager, profile, eBACnetObjectTypes.EventEnrollment, null);
            // The enrollment refers to the multi-state value by its identifier, written as text.
            ee.GetPropertyById(eBACnetPropertyIdentifier.ObjectPropertyReference).Value.Value = msv.Identifier.ToString();

            ((IProtocolSynchronizer<IApplication>)manager).Synchronize(profile, app);

            // Synchronizing through the IProtocolSynchronizer interface must create a notification
            // class named after the acknowledgement mode and reference it from the enrollment.
            IFXBACnetObject nc = ((IFXBACnetObjectProperty)ee.GetPropertyById(eBACnetPropertyIdentifier.NotificationClass)).BACnetObject;
            Assert.Equal(eBACnetObjectTypes.NotificationClass, nc.Type);
            Assert.Equal("NC_AckRequired", nc.Name);
            // AckRequired is stored as the integer value of eBACnetAckRequired.Required, written
            // as a string.
            Assert.Equal(((int)eBACnetAckRequired.Required).ToString(), Value(nc, eBACnetPropertyIdentifier.AckRequired));
            // EventId is the event's ExportIndex, which is 7.
            Assert.Equal("7", Value(ee, eBACnetPropertyIdentifier.EventId));
            // EventParameters carries one state for each state of the event.
            Assert.Equal(m_event.States.Count, ((IFXBACnetStatesProperty)ee.GetPropertyById(eBACnetPropertyIdentifier.EventParameters)).States.Count);
        }

        /// <summary>
        /// A saved profile with an on/off scheduler's (1101) schedule on the HVAC mode and its
        /// alternate schedule, both driving one multi-state value, loads for an application whose
        /// scheduler no longer has its exception days connected: the alternate schedule goes, the
        /// multi-state value stays with the schedule.
        /// </summary>
        [Fact]
        public void AScheduleKeepsItsValueObjectWhenItsAlternateScheduleGoes()
        {
            IApplication app = Application();
            IProfileFactory profiles = FactoryRepository.GetFactory<IProfileFactory>();
            ObjectItemList<IInput> inputs = new ObjectItemList<IInput>();
            ObjectItemList<IOutput> outputs = new ObjectItemList<IOutput>();
            // Creates five inputs and one output of type "40060". Only In0 and In1 get sources, so
            // the inputs after them stay unconnected.
            for (int i = 0; i < 5; i++)
                inputs.Add(new Input("In" + i, true, "40060", false));
            outputs.Add(new Output("Out0", TypeBuilder.GetInstance().Build("40060"), true));
            NativeObject scheduler = new NativeObject("SCH", "", "O_SCH_ID", "Schedulers", 1101);
            scheduler.UserName = "SCH";
            scheduler.AttachProfile(new ObjectProfile(inputs, outputs, new Attributes()));
            // S1 feeds In0 and S2 feeds In1. Each item is added to the network profile so that the
            // saved FXItmKey values can resolve.
            foreach (string key in new[] { "S1", "S2" })
            {
                INetworkItem item = profiles.CreateNetworkItem(eStorageType.Permanent, "nci" + key, TypeBuilder.GetInstance().Build("40060"), eDirection.Input);
                item.Key = key;
                app.NetworkProfile.AddItem(item);
                ((Input)inputs[key == "S1" ? 0 : 1]).Source = (ISource)item;
            }
            ((Output)outputs[0]).Targets.Add((ITarget)m_mode);
            ((DeviceApplication)app.DeviceApplications[0]).AddInternalObject(scheduler);
            // Template for one saved Schedule object: {0} is its type, {2} is PresentValue linked
            // to I2, {3} is WeeklySchedule linked to key {5}, and {4} references the object of
            // type {1} with ObjId 0. {5} is replaced with S1 or S2 before string.Format fills the
            // rest, because Format has no argument for it.
            string schedule = "<Obj Id=\"{0}\"><Props><Prop Id=\"{2}\" FXItmKey=\"I2\" /><Prop Id=\"{3}\" FXItmKey=\"{5}\" Value=\"{5}\" />" +
                "<Prop Id=\"{4}\" ObjId=\"0\" ObjType=\"{1}\" /></Props></Obj>";
            XmlDocument doc = new XmlDocument();
            // The saved order is the schedule on S1, then the multi-state value on I2, then the
            // schedule on S2. Both schedules reference the same multi-state value.
            doc.LoadXml(string.Format("<BACnetProfile UoM=\"SI\"><Objs>" + schedule.Replace("{5}", "S1") + "<Obj Id=\"{1}\"><Props><Prop Id=\"{2}\" FXItmKey=\"I2\" /></Props></Obj>" +
                schedule.Replace("{5}", "S2") + "</Objs></BACnetProfile>", (int)eBACnetObjectTypes.Schedule, (int)eBACnetObjectTypes.MSV,
                (int)eBACnetPropertyIdentifier.PresentValue, (int)eBACnetPropertyIdentifier.WeeklySchedule, (int)eBACnetPropertyIdentifier.ListOfObjectPropertyReferences));
            IBACnetProfileManager manager = new BACnetProfileManager();
            // Builds the manager's items supplier from the application before Load runs; the
            // supplier it returns is not kept.
            manager.BuildItemsSupplier(app);

            IBACnetProfile profile = manager.Load(doc.DocumentElement);

            // Single fails unless exactly one Schedule survived the load. Its reference must
            // resolve to the multi-state value, which is still in the profile.
            IFXBACnetObject msv = ((IFXBACnetObjectProperty)profile.FXBACnetObjs.Single(o => o.Type == eBACnetObjectTypes.Schedule)
                .GetPropertyById(eBACnetPropertyIdentifier.ListOfObjectPropertyReferences)).BACnetObject;
            Assert.Equal(eBACnetObjectTypes.MSV, msv.Type);
            Assert.Contains(msv, profile.FXBACnetObjs);
        }

        /// <summary>
        /// A profile as the .apd saves it (no device object, links by FX key) loads without its
        /// application, linked to the network items (an object on an unknown key is dropped);
        /// Update names the device.
        /// </summary>
        [Fact]
        public void ManagerLoadsASavedProfileAndUpdatesItFromTheNetworkProfile()
        {
            IApplication app = Application();
            IBACnetProfileManager manager = new BACnetProfileManager();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(string.Format("<BACnetProfile UoM=\"SI\"><Objs><Obj Id=\"{0}\"><Props><Prop Id=\"{2}\" FXItmKey=\"I1\" /></Props></Obj>" +
                "<Obj Id=\"{1}\"><Props><Prop Id=\"{2}\" FXItmKey=\"I9\" /></Props></Obj></Objs></BACnetProfile>",
                (int)eBACnetObjectTypes.AV, (int)eBACnetObjectTypes.MSV, (int)eBACnetPropertyIdentifier.PresentValue));

            // Only the network profile is given, with no application, so the supplier knows I1 and
            // I2 but not I9.
            manager.BuildItemsSupplier(app.NetworkProfile, null, null);
            IBACnetProfile profile = manager.Load(doc.DocumentElement);
            // Right after loading, the analog value sits at index 1 and is already linked to I1.
            Assert.Equal(m_temp.Key, ((IFXBACnetItemProperty)profile.FXBACnetObjs[1].GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item.Key);
            // The multi-state value on the unknown key I9 was dropped.
            Assert.DoesNotContain(profile.FXBACnetObjs, o => o.Type == eBACnetObjectTypes.MSV);
            // Update supplies the device name and model that the saved profile lacks.
            manager.Update(profile, "AHU", "FX15");

            // After Update the device comes first and the two File objects follow the analog
            // value, which keeps its link.
            Assert.Equal(new[] { eBACnetObjectTypes.Device, eBACnetObjectTypes.AV, eBACnetObjectTypes.File, eBACnetObjectTypes.File },
                profile.FXBACnetObjs.Select(o => o.Type).ToArray());
            Assert.Equal("AHU", profile.FXBACnetObjs[0].Name);
            Assert.Equal("FX15", Value(profile.FXBACnetObjs[0], eBACnetPropertyIdentifier.ModelName));
            Assert.Equal(m_temp.Key, ((IFXBACnetItemProperty)profile.FXBACnetObjs[1].GetPropertyById(eBACnetPropertyIdentifier.PresentValue)).Item.Key);
        }

        /// <summary>
        /// The documentation of a synchronized profile lists each object with its type, instance
        /// and linked FX point.
        /// </summary>
        [Fact]
        public void ProfileDocumentationListsTheObjectsAndTheirPoints()
        {
            IApplication app = Application();
            IBACnetProfileManager manager = new BACnetProfileManager();
            IBACnetProfile profile = manager.Create(eMeasureSystem.SI);
            Add(manager, profile, eBACnetObjectTypes.Device, null);
            IFXBACnetObject av = Add(manager, profile, eBACnetObjectTypes.AV, "I1");
            profile.Synchronize(app);
            // A unique name in the temp folder keeps repeated or parallel runs from sharing the
            // file.
            string file = Path.Combine(Path.GetTempPath(), "bacnetdoc_" + Guid.NewGuid().ToString("N") + ".doc");

            profile.GenerateDocumentation("AHU", file);

            string[] lines = System.IO.File.ReadAllLines(file);
            // The file is deleted before the assertions, so a failing assertion does not leave it
            // behind.
            System.IO.File.Delete(file);
            Assert.Contains("AHU - BACnet Objects:", lines);
            Assert.Contains("Object Name\tObject Type\tInstance\tFX Point", lines);
            // Rows are tab separated: the object name, the type spelled as AnalogValue, the
            // instance identifier, and the linked item's name rather than its key.
            Assert.Contains(av.Name + "\tAnalogValue\t" + av.Identifier + "\tnvoSupplyTemp", lines);
            // The device row starts with "AHU", which is the name given both to the application
            // and to GenerateDocumentation.
            Assert.Contains(lines, l => l.StartsWith("AHU\tDevice\t"));
        }
    }
}
