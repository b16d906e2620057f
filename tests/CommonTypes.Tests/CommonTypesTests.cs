/*
 * Tests the type system built from the data files beside the test assembly. It covers SNVT
 * numeric, enum, struct and text types, type default priorities and the analog signal catalogue.
 * It also covers item XML round trips, raw byte conversion, measure-system conversion and the
 * editor forms chosen for each item type. Most tests first create the DBConnections singleton over
 * the Data folder and then take the shared builders. Values are checked both as internal SI
 * numbers and in their presentation form.
 */
using System;
using System.IO;
using System.Linq;
using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Types.Signals;
using JALBERIO.Common.Types.UI;
using JALBERIO.Common.UoM;
using Xunit;

namespace CommonTypes.Tests
{
    public class CommonTypesTests
    {
        /// <summary>
        /// Resolved from the test assembly's location rather than the working directory.
        /// </summary>
        static string DataFolder
        {
            get { return Path.Combine(Path.GetDirectoryName(typeof(CommonTypesTests).Assembly.Location), "Data"); }
        }

        /// <summary>
        /// Creates the DBConnections singleton over the Data folder first, then takes the shared
        /// TypeBuilder, matching the order the tests follow.
        /// </summary>
        static TypeBuilder Builder()
        {
            DBConnections.CreateInstance(DataFolder);
            return TypeBuilder.GetInstance();
        }

        [Fact]
        public void TypeBuilderBuildsTheShippedNumericEnumStructAndTextTypes()
        {
            TypeBuilder tb = Builder();

            INumericType temp = (INumericType)tb.Build("105");
            Assert.Equal(new object[] { "SNVT_temp_p", "SNVT_105", 105, 2, eNativeType.SN2, 2 },
                new object[] { temp.Name, temp.ID, temp.NumericID, temp.Length, temp.NativeType, temp.Decimals });
            // The numeric type has two decimals, so its range is given to the hundredth.
            Assert.Equal(new[] { -273.17, 327.66 }, new[] { temp.Min.InternalValue, temp.Max.InternalValue });
            // 327.67 is one hundredth above Max, so the value is marked invalid rather than
            // clamped.
            Assert.True(temp.CreateValue(327.67).IsInvalid);
            // Building by "SNVT_105" gives the same instance as "105", so built types are shared.
            Assert.Same(temp, tb.Build("SNVT_105"));

            IEnumType occupancy = (IEnumType)tb.Build("109");
            Assert.Equal(new[] { "OC_OCCUPIED", "OC_UNOCCUPIED", "OC_BYPASS", "OC_STANDBY", "OC_NUL" }, occupancy.States.Select(s => s.Name));
            // The enum's invalid value maps to its OC_NUL state.
            Assert.Equal("OC_NUL", ((IEnumValue)occupancy.Invalid).ToState().Name);
            // The default states come from the type defaults data, not from the enum's own states.
            Assert.Equal("1,2", occupancy.TypeInfo.DefaultStates);

            IStructType sw = (IStructType)tb.Build("95");
            Assert.Equal(new[] { "value", "state" }, sw.Fields.Select(f => f.FieldName));
            // Each struct field carries its own type's numeric ID.
            Assert.Equal(new[] { 21, 40001 }, sw.Fields.Select(f => f.NumericID));
            Assert.Equal(2, sw.Length);
            Assert.True(tb.IsStruct("95"));

            Assert.IsAssignableFrom<ITextType>(tb.Build("36"));
            // Text type 36 has a length of 31.
            Assert.Equal(31, tb.Build("36").Length);

            IEnumType digital = (IEnumType)tb.BuildDigitalSignal();
            Assert.Equal(new[] { "(0,Off)", "(1,On)" }, digital.States.Select(s => s.ToString()));
        }

        [Fact]
        public void SNVTTypeBuilderBuildsTheShippedTypesFromTheFileItIsGiven()
        {
            // This builder reads the SNVT file whose path it is given, but DBConnections is still
            // created first, as in the other tests.
            DBConnections.CreateInstance(DataFolder);
            SNVTTypeBuilder sb = SNVTTypeBuilder.GetInstance(Path.Combine(DataFolder, "Types", "SNVTs.xml"));

            IStructType sw = (IStructType)sb.Build("95");
            Assert.Equal("SNVT_switch", sw.Name);
            Assert.Equal(new[] { "value", "state" }, sw.Fields.Select(f => f.FieldName));
            // GetIDFromName returns the numeric ID of the named field of a struct type, as a
            // string.
            Assert.Equal("21", sb.GetIDFromName("SNVT_95", "value"));
            Assert.True(sb.IsStruct("95"));
            Assert.False(sb.IsStruct("105"));

            // GetSpecialType classifies a type, and a signal from BuildSignal counts as Signal.
            Assert.Equal(eSpecialType.Numeric, SNVTTypeBuilder.GetSpecialType(sb.Build("SNVT_39")));
            Assert.Equal(eSpecialType.Enumeration, SNVTTypeBuilder.GetSpecialType(sb.Build("108")));
            Assert.Equal(eSpecialType.Signal, SNVTTypeBuilder.GetSpecialType(sb.BuildSignal("AI_0_10V")));
            Assert.Equal("HVAC_NUL", ((IEnumValue)sb.Build("108").Invalid).ToState().Name);
        }

        [Fact]
        public void TypeDefaultManagerOrdersCompatibleTypesByTheirPriority()
        {
            DBConnections.CreateInstance(DataFolder);
            TypeDefaultManager m = TypeDefaultManager.CreateInstance();

            // Spaces after commas are accepted, and 105 ranks first among the three IDs.
            Assert.Equal("105", m.GetFirstType("113, 109,105"));
            // The list is reordered by priority regardless of its input order.
            Assert.Equal(new[] { 105, 109, 113, 7, 3 }, m.GetFilteredList("7,113,3,109,105").Select(i => i.Id));
            Assert.Equal("1,2", m.GetTypeInfo("109").DefaultStates);
            Assert.Equal(9000000, m.GetTypeInfo("12").Priority);
        }

        [Fact]
        public void SignalsManagerReadsTheAnalogCatalogue()
        {
            SignalsManager sm = SignalsManager.GetInstance();

            // The dictionary maps a signal key to its display name.
            Assert.Equal(5, sm.getSignalsList().Count);
            Assert.Equal("NTC 10K", sm.getSignalsList()["AI_NTC10K"]);

            PassiveSensor ntc = Assert.IsType<PassiveSensor>(sm.GetSignal("AI_NTC10K"));
            Assert.Equal(new[] { 1.129148E-3, 2.34125E-4, 8.76741E-8 }, ntc.SensorCoefs);
            Assert.Equal(new object[] { eChannelDirection.Input, eChannelType.Analog, (byte)39, 105, "NTC 10K", -40.0, 120.0 },
                new object[] { ntc.Direction, ntc.ChannelType, ntc.FwID, ntc.NumericID, ntc.SignalName, ntc.Min, ntc.Max });

            Assert.IsType<SQRTSensor>(sm.GetSignal("AI_4_20MA_SQRT"));
            Assert.IsType<ActiveSensor>(sm.GetSignal("AI_0_10V"));
            AnalogType output = sm.GetSignal("AO_0_10V");
            // Checks the exact runtime type, so the output signal must not be one of the sensor
            // subclasses.
            Assert.Equal(typeof(AnalogType), output.GetType());
            Assert.Equal(eChannelDirection.Output, output.Direction);
            // An unknown key gives null rather than an exception.
            Assert.Null(sm.GetSignal("AI_UNKNOWN"));
        }

        [Fact]
        public void ItemBuilderWritesAnItemToXmlAndReadsItBack()
        {
            TypeBuilder tb = Builder();
            // Building an item from a struct type gives a struct item with one field item per type
            // field, addressable by name.
            IStructItem sw = (IStructItem)ItemBuilder.Build("fan", tb.Build("95"));
            sw.Fields["value"].Value = ((INumericType)sw.Fields["value"].Type).CreateValue(75.5);
            sw.Fields["state"].Value = sw.Fields["state"].Type.CreateValue(1);

            string file = Path.Combine(Path.GetTempPath(), "CommonTypes.Tests.item.xml");
            ItemBuilder.Serialize(file, sw);
            // The file is deleted straight after reading, and everything checked next comes from
            // the deserialized copy.
            IStructItem back = (IStructItem)ItemBuilder.DeSerialize(file);
            File.Delete(file);

            Assert.Equal("fan", back.Name);
            Assert.Equal("SNVT_95", back.Type.ID);
            Assert.Equal(new[] { "value", "state" }, back.Fields.Select(f => f.Name));
            Assert.Equal(75.5, ((INumericValue)back.Fields["value"].Value).InternalValue);
            Assert.Equal("SW_ON", ((IEnumValue)back.Fields["state"].Value).ToState().Name);
            // Deserialization restores each field's link to its parent. Offset 1 places "state"
            // after the one-byte "value" within the two-byte struct.
            Assert.Same(back, back.Fields["state"].Parent);
            Assert.Equal(1, back.Fields["state"].Offset);

            IItem occupancy = ItemBuilder.Build("occ", tb.Build("109"));
            occupancy.Value = occupancy.Type.CreateValue(2);
            // The in-memory Serialize overload feeds DeSerialize directly; the enum value 2 comes
            // back as OC_BYPASS and valid.
            IItem occBack = ItemBuilder.DeSerialize(ItemBuilder.Serialize(occupancy), true);
            Assert.Equal("OC_BYPASS", ((IEnumValue)occBack.Value).ToState().Name);
            Assert.False(occBack.Value.IsInvalid);
        }

        [Fact]
        public void NumericValuesTravelAsScaledRawNumbers()
        {
            TypeBuilder tb = Builder();
            IType tempP = tb.Build("105");
            IType temp = tb.Build("39");

            byte[] raw = Converter.ValueToRaw(tempP, tempP.CreateValue(-10.5), false);
            // -10.5 with two decimals is -1050, which is 0xFBE6 in 16-bit two's complement, low
            // byte first when the flag is false.
            Assert.Equal(new byte[] { 0xE6, 0xFB }, raw);
            Assert.Equal(-10.5, ((INumericValue)Converter.RawToValue(tempP, raw, false)).InternalValue);
            // With the flag true the same value comes out high byte first.
            Assert.Equal(new byte[] { 0xFB, 0xE6 }, Converter.ValueToRaw(tempP, tempP.CreateValue(-10.5), true));
            // 0x7FFF read low byte first is 32767, which is 327.67 at two decimals, above Max, so
            // it reads back as invalid.
            Assert.True(Converter.RawToValue(tempP, new byte[] { 0xFF, 0x7F }, false).IsInvalid);

            // SNVT_temp: 0.1 * (raw - 2741)
            raw = Converter.ValueToRaw(temp, temp.CreateValue(21.5), false);
            // 21.5 gives 215 + 2741 = 2956 = 0x0B8C, low byte first.
            Assert.Equal(new byte[] { 0x8C, 0x0B }, raw);
            Assert.Equal(21.5, ((INumericValue)Converter.RawToValue(temp, raw, false)).InternalValue);

            IStructType sw = (IStructType)tb.Build("95");
            IValue on = sw.CreateValue(new IValue[] { sw.Fields[0].CreateValue(100.0), sw.Fields[1].CreateValue(1) });
            // The struct's raw form is its fields' bytes in field order, one byte each here.
            Assert.Equal(new byte[] { 200, 1 }, Converter.ValueToRaw(sw, on, false));
            Assert.Equal("{100 (1,SW_ON)}", Converter.RawToValue(sw, new byte[] { 200, 1 }, false).ToString());
        }

        [Fact]
        public void AnAnalogSignalValueReadsBackAsItWasWritten()
        {
            // NTC 10K, -40 to 120 °C: the two bytes hold the value itself.
            AnalogType ntc = SignalsManager.GetInstance().GetSignal("AI_NTC10K");
            byte[] raw = Converter.ValueToRaw(ntc, ntc.CreateValue(-10.0), false);
            // Compared to six decimal places, as the round trip goes through the sensor's raw
            // form.
            Assert.Equal(-10, ((INumericValue)Converter.RawToValue(ntc, raw, false)).ToNumeric(), 6);
        }

        [Fact]
        public void EnumValuesComeFromTheirStatesAndUnknownOnesAreInvalid()
        {
            IEnumType occupancy = (IEnumType)Builder().Build("109");

            // A value string may be "(number,NAME)" or a plain number.
            Assert.Equal(2, occupancy.CreateValue("(2,OC_BYPASS)").ToNumeric());
            Assert.Equal(3, occupancy.CreateValue("3").ToNumeric());
            // 7 is not a state of this enum, so the value is invalid and prints as the OC_NUL
            // state, 255.
            Assert.True(occupancy.CreateValue(7).IsInvalid);
            Assert.Equal("(255,OC_NUL)", occupancy.CreateValue(7).ToString());
            // A state name alone is not accepted and throws TypesException.
            Assert.Throws<TypesException>(() => occupancy.CreateValue("OC_BYPASS"));
        }

        [Fact]
        public void NumericValuesConvertBetweenTheMeasureSystemsOfTheirType()
        {
            INumericType temp = (INumericType)Builder().Build("105");

            // 68 given in the US system is stored as 20 internally and still presented as 68.
            INumericValue v = temp.CreateValue(68.0, eMeasureSystem.US);
            Assert.Equal(20, v.InternalValue, 6);
            Assert.Equal(68, v.PresentationValue, 6);
            Assert.Equal("°F", v.Unit.Label);
            Assert.Equal("0.00", temp.GetFormatString(eMeasureSystem.US));
        }

        [Fact]
        public void FormManagerGivesTheEditorOfTheItemType()
        {
            TypeBuilder tb = Builder();
            IItem temp = ItemBuilder.Build("room", tb.Build("105"));
            temp.Value = ((INumericType)temp.Type).CreateValue(20.0);

            // The editor class follows the item's type, and with MeasureSystem.US the 20 °C value
            // reaches the editor as 68.
            IFormEditor editor = FormManager.GetEditor(MeasureSystem.US, temp);
            Assert.IsType<FrmNumeric>(editor);
            Assert.Equal(68, ((INumericValue)editor.Value).ToNumeric(), 6);

            Assert.IsType<FrmEnum>(FormManager.GetEditor(MeasureSystem.SI, ItemBuilder.Build("occ", tb.Build("109"))));
            Assert.IsType<FrmDigital>(FormManager.GetEditor(MeasureSystem.SI, ItemBuilder.Build("pump", tb.BuildDigitalSignal())));
            Assert.IsType<FrmAnalog>(FormManager.GetEditor(MeasureSystem.SI, ItemBuilder.Build("sensor", tb.BuildAnalogSignal("AI_NTC10K"))));
            // A struct item has no editor and is refused with TypesException.
            Assert.Throws<TypesException>(() => FormManager.GetEditor(MeasureSystem.SI, ItemBuilder.Build("fan", tb.Build("95"))));
        }

        [Fact]
        public void TheNumericEditorGivenAValueShowsTheUnitAndLimitsOfTheValuesSystem()
        {
            IItem temp = ItemBuilder.Build("room", Builder().Build("105"));
            temp.Value = ((INumericType)temp.Type).CreateValue(20.0);
            IFormEditor editor = FormManager.GetEditor(MeasureSystem.SI, temp);

            // The editor was opened in SI, but assigning a US value switches its labels to the US
            // unit and limit.
            editor.Value = ((INumericType)temp.Type).CreateValue(68.0, eMeasureSystem.US);
            System.Windows.Forms.Form form = (System.Windows.Forms.Form)editor;
            // Find searches nested controls, so the labels are found wherever they sit on the
            // form.
            Assert.Equal(new[] { "[°F]", "621.78" }, new[] { "lblUnits", "lblMax" }.Select(n => form.Controls.Find(n, true)[0].Text));
        }
    }
}
