/*
 * Tests UoMManager on the units database in the Data folder, using a stub numeric type that
 * carries only an ID and a numeric SNVT index. The tests cover conversion between units of one
 * quantity, the compatible and BACnet unit lists per measurement system, what unknown types get,
 * and how a unit index or a type ID maps to systems, labels and BACnet defaults.
 */
using System;
using System.IO;
using System.Linq;
using JALBERIO.Common;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using Xunit;

namespace UoM.Tests
{
    public class UoMManagerTests
    {
        /// <summary>
        /// The numeric IDs 105 and 15 are the same numbers later passed as text to GetUnitLabel and
        /// GetBACnetDefault, and 105 as an int to GetMeasurementSystem.
        /// </summary>
        static readonly SnvtType Temp = new SnvtType("SNVT_temp_p", 105);
        static readonly SnvtType Press = new SnvtType("SNVT_press_p", 113);
        static readonly SnvtType Flow = new SnvtType("SNVT_flow", 15);

        static UoMManager Manager()
        {
            // The connection is set up before the manager is fetched in every test, so each test
            // works whatever order the tests run in.
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(UoMManagerTests).Assembly.Location), "Data"));
            return UoMManager.GetInstance();
        }

        [Fact]
        public void ConvertsATemperatureBetweenTheSIAndUSUnitsOfItsType()
        {
            UoMManager m = Manager();
            IUnits units = m.GetUoMList(Temp);
            IBaseUnit celsius = units[eMeasureSystem.SI].Unit, fahrenheit = units[eMeasureSystem.US].Unit;

            Assert.Equal(new[] { "°C", "°F" }, new[] { celsius.Label, fahrenheit.Label });
            // 20 °C is 20 × 9/5 + 32 = 68 °F and −40 is the same in both scales; the third
            // argument is the number of decimals compared.
            Assert.Equal(68, m.Convert(20, celsius, fahrenheit), 6);
            Assert.Equal(-40, m.Convert(-40, fahrenheit, celsius), 6);
            Assert.Equal(1, units[eMeasureSystem.US].UnitID);
            // UK has no temperature entry of its own: it is the same object as the SI entry, °C.
            Assert.Same(units[eMeasureSystem.SI], units[eMeasureSystem.UK]);
        }

        [Fact]
        public void CompatibleListsHoldTheUnitsOfTheQuantityUnderTheirSystems()
        {
            UoMManager m = Manager();
            ICompatibleUnits pressure = m.GetCompatibleUoMList(Press);

            Assert.Equal(new[] { "Pa", "kPa", "bar" }, pressure[eMeasureSystem.SI].Select(u => u.Unit.Label));
            Assert.Equal(new[] { "psi" }, pressure[eMeasureSystem.US].Select(u => u.Unit.Label));
            // Only Pa carries a unit index, 0, like the 1 of the temperature's US unit above; the
            // other compatible units carry −1.
            Assert.Equal(new[] { 0, -1, -1 }, pressure[eMeasureSystem.SI].Select(u => u.UnitID));
            // Index 1 of the SI list is kPa: 100 kPa at 6.89476 kPa per psi is about 14.5038 psi,
            // compared to 4 decimals.
            Assert.Equal(14.5038, m.Convert(100, pressure[eMeasureSystem.SI][1].Unit, pressure[eMeasureSystem.US][0].Unit), 4);
            // The compatible lists give three entries when enumerated.
            Assert.Equal(3, pressure.Count());

            ICompatibleUnits bacnet = m.GetBACnetCompatibleUoMList(Temp);
            // Each BACnet unit is shown as label, BACnet id and default flag; °C and °F are the
            // defaults of their systems, and K is listed but is not a default.
            Assert.Equal(new[] { "K 63 False", "°C 62 True" }, bacnet[eMeasureSystem.SI].Select(u => Describe((IBACnetUnit)u.Unit)));
            Assert.Equal(new[] { "°F 64 True" }, bacnet[eMeasureSystem.US].Select(u => Describe((IBACnetUnit)u.Unit)));

            // A type without compatible units in the database gets null, not an empty list.
            Assert.Null(m.GetCompatibleUoMList(new SnvtType("N2_Region_1", 80001)));
        }

        [Fact]
        public void UnitsOfOtherQuantitiesAreRefusedAndUnknownTypesAreAdimensional()
        {
            UoMManager m = Manager();
            IBaseUnit celsius = m.GetUoM(Temp, eMeasureSystem.SI);

            // Units of different quantities, here temperature and pressure, cannot be converted
            // and throw.
            Assert.Throws<InvalidDataException>(() => m.Convert(1, celsius, m.GetUoM(Press, eMeasureSystem.SI)));
            Assert.Null(m.GetQuantity(4711));
            // The two GetQuantity overloads differ on an unknown ID: the int form gives null and
            // the string form an Adimensional quantity; the type's unit label is #, while
            // GetUnitLabel gives null.
            Assert.Equal("Adimensional", m.GetQuantity("4711").Name);
            Assert.Equal("#", m.GetUoM(new SnvtType("SNVT_unknown", 4711), eMeasureSystem.US).Label);
            Assert.Null(m.GetUnitLabel("4711", eMeasureSystem.SI));
        }

        [Fact]
        public void EachMeasurementSystemFindsItsOwnUnitOrFallsBack()
        {
            UoMManager m = Manager();

            // Unit index 0 of the temperature type serves both SI and UK, index 1 only US.
            Assert.Equal(new[] { eMeasureSystem.SI, eMeasureSystem.UK }, m.GetMeasurementSystem(105, 0));
            Assert.Equal(new[] { eMeasureSystem.US }, m.GetMeasurementSystem(105, 1));
            Assert.Equal(m.GetUoMList(Flow)[eMeasureSystem.UK].Unit.Label, m.GetUnitLabel("15", eMeasureSystem.UK));
            Assert.Equal("m³/h", m.GetUnitLabel("15", eMeasureSystem.UK));
            // UK falls back to the SI label for temperature, matching the shared entry in the
            // first test.
            Assert.Equal("°C", m.GetUnitLabel("105", eMeasureSystem.UK));
            Assert.Equal("%", m.GetUnitLabel("81", eMeasureSystem.US));
            // 62 and 64 are the BACnet ids of the default °C and °F listed in the second test.
            Assert.Equal(new[] { 135, 62, 64 }, new[] { m.GetBACnetDefault("15", eMeasureSystem.UK), m.GetBACnetDefault("105", eMeasureSystem.UK), m.GetBACnetDefault("105", eMeasureSystem.US) });
        }

        static string Describe(IBACnetUnit u)
        {
            // The bool prints as True or False, which is how the expected strings spell it.
            return u.Label + " " + u.BACnetId + " " + u.IsDefault;
        }

        /// <summary>
        /// A numeric type as UoMManager reads it: its ID and its numeric SNVT index; nothing else is asked.
        /// </summary>
        class SnvtType : INumericType
        {
            public SnvtType(string id, int numericID) { ID = id; NumericID = numericID; }
            public string ID { get; }
            public int NumericID { get; }
            public string Name => ID;
            public int Decimals => 2;
            public eNativeType NativeType => eNativeType.SN2;
            public IUnits UnitsOfMeasures => null;

            /// <summary>
            /// The members below throw, so a test fails at once if the manager reads more of the
            /// type than the members above.
            /// </summary>
            public string FieldName => throw new NotSupportedException();
            public int Length => throw new NotSupportedException();
            public bool HasInvalid => throw new NotSupportedException();
            public IValue Invalid => throw new NotSupportedException();
            public bool HasDefault => throw new NotSupportedException();
            public IValue Default => throw new NotSupportedException();
            public ITypeInfo TypeInfo => throw new NotSupportedException();
            public IQuantity Quantity => throw new NotSupportedException();
            public ICompatibleUnits CompatibleUnits => throw new NotSupportedException();
            public INumericValue Max => throw new NotSupportedException();
            public INumericValue Min => throw new NotSupportedException();
            public double A_Coef => throw new NotSupportedException();
            public double B_Coef => throw new NotSupportedException();
            public double C_Coef => throw new NotSupportedException();
            public IValue CreateValue(object parms) => throw new NotSupportedException();
            public IValue GetDefault() => throw new NotSupportedException();
            public INumericValue CreateValue(double val) => throw new NotSupportedException();
            public INumericValue CreateValue(int val) => throw new NotSupportedException();
            public INumericValue CreateValue(string val) => throw new NotSupportedException();
            public INumericValue CreateValue(object parms, eMeasureSystem system) => throw new NotSupportedException();
            public INumericValue CreateValue(double val, eMeasureSystem system) => throw new NotSupportedException();
            public INumericValue CreateValue(int val, eMeasureSystem system) => throw new NotSupportedException();
            public INumericValue CreateValue(string val, eMeasureSystem system) => throw new NotSupportedException();
            public double Convert(double value, eMeasureSystem from, eMeasureSystem to) => throw new NotSupportedException();
            public string GetFormatString(eMeasureSystem sys) => throw new NotSupportedException();
        }
    }
}
