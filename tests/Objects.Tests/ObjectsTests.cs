/*
 * Checks the object factory built from the database in the Data folder next to the test assembly.
 * The tests cover the PID template's layout and defaults, fresh copies per call, retyping when
 * units change, device-dependent AI objects, room sensor N2 items and the FX15's sensor limit, and
 * PLC objects updated from XML and their variable file.
 */
using System.IO;
using System.Linq;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Factories;
using Xunit;

namespace Objects.Tests
{
    public class ObjectsTests
    {
        /// <summary>
        /// The database instance is created on every call, before the factory is fetched from the
        /// repository.
        /// </summary>
        static IObjectFactory Factory()
        {
            // The path is built from the test assembly's location, so it does not depend on the
            // working directory.
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(ObjectsTests).Assembly.Location), "Data"));
            return FactoryRepository.GetFactory<IObjectFactory>();
        }

        static IDevice FX15()
        {
            // Factory is called first so the database is set before the device factory is used.
            Factory();
            return FactoryRepository.GetFactory<IDeviceFactory>().CreateDevice("FX15", "V2_0");
        }

        [Fact]
        public void ObjectFactoryBuildsTheShippedPidLoopFromItsTemplate()
        {
            IAppObject pid = Factory().CreateAppObject("O_PID_ID");

            // FwID is compared as a short because the boxed values must match in type.
            Assert.Equal(new object[] { "PID", "O_PID_ID", "Control", (short)30 },
                new object[] { pid.Name, pid.SwID, pid.Category, ((INativeObject)pid).FwID });
            Assert.Equal(new[] { "Feedback", "RemoteSetpoint", "Enable" }, pid.Inputs.Select(i => i.Name));
            Assert.Equal(new[] { "Output", "Error" }, pid.Outputs.Select(o => o.Name));
            Assert.Equal(new[] { "Units", "Setpoint", "ProportionalBand", "IntegralTime" }, pid.Attributes.Select(a => a.Name));

            // Inputs and attributes share the CDB, laid out by position: 2 + 3 + 2 bytes of inputs, then the attributes.
            Assert.Equal(new short[] { 0, 2, 5 }, pid.Inputs.Select(i => i.FWInfo.Offset));
            // Attributes start at 7, the 2 + 3 + 2 input bytes. Offsets 8, 10 and 12 give Units
            // one byte and each other attribute two.
            Assert.Equal(new short[] { 7, 8, 10, 12 }, pid.Attributes.Select(a => a.FWInfo.Offset));
            // The CDB totals 17 bytes.
            Assert.Equal(3 + 7 + 1 + 2 + 2 + 2, pid.FwDimension.CDB);
            // Outputs are laid out in their own DDB.
            Assert.Equal(new short[] { 0, 2 }, pid.Outputs.Select(o => o.FWInfo.Offset));
            // Error is internal, Output is not.
            Assert.Equal(new[] { false, true }, pid.Outputs.Select(o => o.IsInternal));
            // The second input, RemoteSetpoint, is extended.
            Assert.True(pid.Inputs[1].IsExtended);

            // The setpoint takes the type of the first unit, and the plain attributes their defaults.
            Assert.Equal("SNVT_105", pid.Attributes[1].Type.ID);
            // ProportionalBand defaults to 10 and IntegralTime to 300.
            Assert.Equal(10f, pid.Attributes[2].Value.ToSingle());
            Assert.Equal(300f, pid.Attributes[3].Value.ToSingle());
        }

        [Fact]
        public void EachCreatedObjectIsAFreshCopyOfTheTemplate()
        {
            IObjectFactory factory = Factory();
            IAppObject first = factory.CreateAppObject("O_AND_ID");
            first.Key = "A";
            first.UserName = "AND1";

            IAppObject second = factory.CreateAppObject("O_AND_ID");

            // An input's key is built from its object's key, "A" followed by "\RIN\In1".
            Assert.Equal("A\\RIN\\In1", first.Inputs[0].Key);
            // Settings on the first copy do not reach the second.
            Assert.Null(second.Key);
            Assert.Null(second.UserName);
            // The inputs are separate objects, and each points back to its own object.
            Assert.NotSame(first.Inputs[0], second.Inputs[0]);
            Assert.Same(second, second.Inputs[0].ContainerObject);
        }

        [Fact]
        public void ChangingTheUnitRetypesTheUnitDependentAttributeAndResetsItsDefault()
        {
            IAppObject pid = Factory().CreateAppObject("O_PID_ID");
            IAttribute units = pid.Attributes[0];
            IAttribute setpoint = pid.Attributes[1];

            // The Units states are the type IDs of the units: Temperature 105, Percent 81, Pressure 113.
            units.Value = units.Type.CreateValue(81);

            // The setpoint is retyped to the Percent type, its default becomes 50 and its maximum
            // for unit 81 is 100.
            Assert.Equal("SNVT_81", setpoint.Type.ID);
            Assert.Equal(50f, setpoint.Value.ToSingle());
            Assert.Equal(100f, ((IUnitDependentAttribute)setpoint).GetUnitDependentValues(81).MaxValue);
        }

        [Fact]
        public void DeviceDependentObjectsTakeTheirChannelAndSetupTypesFromTheDevice()
        {
            IDevice fx15 = FX15();
            // Passing the device builds the AI object with device-typed attributes.
            IAppObject ai = Factory().CreateAppObject("O_AI_ID", fx15);

            Assert.IsAssignableFrom<IHwObject>(ai);
            Assert.Equal(eAppObjectType.DeviceDependent | eAppObjectType.HwObject,
                ai.AppObjectType & (eAppObjectType.DeviceDependent | eAppObjectType.HwObject));
            // All seven attributes get types, the first two from the FX15's channel and setup.
            Assert.Equal(new[] { "AIChannel", "AISetup", "Units", "SNVT_temp_p", "SNVT_time_sec", "SNVT_temp_p", "SNVT_temp_p" }, ai.Attributes.Select(a => a.Type.Name));
            Assert.Equal(eDirection.Input, ((IHwObject)ai).Direction);

            // Without a device the template keeps the attribute untyped.
            Assert.Null(Factory().CreateAppObject("O_AI_ID").Attributes[0].Type);
        }

        [Fact]
        public void RoomSensorItemsCarryTheirN2AddressesAndTheConfigurationGivesTheDeviceLimit()
        {
            IObjectFactory factory = Factory();
            IAppObject sensor = factory.CreateAppObject("O_NRMSENS_ID");

            Assert.IsAssignableFrom<IRoomSensor>(sensor);
            IN2ObjectItem roomTemp = (IN2ObjectItem)sensor.Outputs[0];
            // Room temperature is object 1, attribute 1, polled fast.
            Assert.Equal(new object[] { "1", "1", eN2PollMode.Fast }, new object[] { roomTemp.ObjNumber, roomTemp.AttNumber, roomTemp.Mode });
            IN2ObjectItem display = (IN2ObjectItem)sensor.Inputs[0];
            // The display input is object 2, written with the Override command.
            Assert.Equal(new object[] { "2", eN2ProtocolCommand.Override }, new object[] { display.ObjNumber, display.ProtocolCommand });
            // The first attribute defaults to 3.
            Assert.Equal(3f, sensor.Attributes[0].Value.ToSingle());
            // A room sensor takes 12 DDB bytes and 6 ShDB bytes.
            Assert.Equal(new[] { 12, 6 }, new[] { sensor.FwDimension.DDB, sensor.FwDimension.ShDB });

            // An FX15 allows at most four room sensors.
            Assert.Equal(4, factory.CreateConfiguration().GetRoomSensorMaxInstances(FX15()));
        }

        [Fact]
        public void PlcObjectsStartFromThePlcTemplateAndReadTheirSourceFromXml()
        {
            IObjectFactory factory = Factory();
            // A new PLC object has the template's four inputs and two outputs.
            IPLCObject plc = factory.CreatePLCObject(ePLCType.PLC_IL);

            Assert.Equal(ePLCType.PLC_IL, plc.PLCType);
            Assert.Equal(new[] { "In1", "In2", "In3", "In4" }, plc.Inputs.Select(i => i.Name));
            Assert.Equal(new[] { "Out1", "Out2" }, plc.Outputs.Select(o => o.Name));

            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<O_PLC_ID><PLC_Extensions><Environment>2</Environment><TextData>\tLOAD\tIn1\n</TextData>" +
                "<Inputs><In1><Alias>Start</Alias><SNVTType>95</SNVTType><Bits /></In1></Inputs><Outputs /><Internals>" +
                "<Limit><VarType>3</VarType><Value>10</Value></Limit><Flag><VarType>4</VarType></Flag></Internals></PLC_Extensions></O_PLC_ID>");
            // The XML supplies the source text, input aliases and types, and the internal
            // variables.
            factory.UpdatePLCObject(plc, doc.DocumentElement);

            Assert.Equal("\tLOAD\tIn1\n", plc.SourceCode);
            // As asserted, VarType 3 reads as Int_Constant and 4 as Int_Bit, in document order.
            Assert.Equal(new[] { eIntVarType.Int_Constant, eIntVarType.Int_Bit }, plc.PLCIntVars.Select(v => v.IntVarType).ToArray());
            // The constant Limit takes its value of 10 from the XML.
            Assert.Equal(10, plc.PLCIntVars[0].Value);
        }

        [Fact]
        public void PlcInternalVariablesDoNotTakeTheInputsAddressesWhenNoOutputIsInTheCdb()
        {
            IObjectFactory factory = Factory();
            IPLCObject plc = factory.CreatePLCObject(ePLCType.PLC_IL);
            plc.Key = "P1";
            XmlDocument doc = new XmlDocument();
            // Both inputs are typed (addresses FF and FE); both outputs go to the DDB.
            doc.LoadXml("<O_PLC_ID><PLC_Extensions><Environment>2</Environment><TextData>\tLOAD\tIn1\n</TextData><Inputs>" +
                "<In1><Alias>Start</Alias><SNVTType>95</SNVTType><Bits /></In1><In2><Alias>Stop</Alias><SNVTType>95</SNVTType><Bits /></In2></Inputs><Outputs>" +
                "<Out1><Alias>Fan</Alias><ConnectionType>5</ConnectionType><Bits /></Out1><Out2><Alias>Pump</Alias><ConnectionType>5</ConnectionType><Bits /></Out2></Outputs>" +
                "<Internals><Flag><VarType>4</VarType></Flag></Internals></PLC_Extensions></O_PLC_ID>");
            factory.UpdatePLCObject(plc, doc.DocumentElement);

            string dir = Path.Combine(Path.GetTempPath(), "PlcVarFile" + System.Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            // CreateVarFile returns the path it wrote, and the directory is removed right after
            // the lines are read.
            string[] lines = File.ReadAllLines(plc.CreateVarFile(dir));
            Directory.Delete(dir, true);

            string flag = lines.Single(l => l.StartsWith("#defb") && l.Contains("Flag"));
            // The third token of the Flag #defb line is its address. "01" keeps it clear of the
            // inputs' FF and FE.
            Assert.Equal("01", flag.Split(new[] { '\t', ' ', ';' }, System.StringSplitOptions.RemoveEmptyEntries)[2]);
        }
    }
}
