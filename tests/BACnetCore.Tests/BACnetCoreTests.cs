/*
 * Tests how CoreGenerator fills BACnet object instances from its tables, giving each property an
 * identifier and qualifiers, and how it finds unit texts. It also tests how TypesUtility and the
 * BACnet structures turn comma-separated or plain text into typed values. Every test builds its
 * own generator or structure, so the tests share no state.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Xml.XPath;
using JALBERIO.BACnet.Core;
using Xunit;

namespace BACnetCore.Tests
{
    /// <summary>
    /// Each test builds its own CoreGenerator.
    /// </summary>
    public class CoreGeneratorTests
    {
        [Fact]
        public void GenerateFillsAnAnalogInputFromItsTable()
        {
            // Generate returns a BACnetObject, and the cast fails if the generated instance is not
            // an AnalogInput.
            AnalogInput ai = (AnalogInput)new CoreGenerator().Generate(typeof(AnalogInput));

            // ObjectType.Value holds the type code as decimal text, so the enum is converted to
            // int and then to a string before comparing.
            Assert.Equal(((int)eBACnetObjectTypes.AI).ToString(), ai.ObjectType.Value);
            Assert.Equal((int)eBACnetPropertyIdentifier.PresentValue, ai.PresentValue.BACnetPropertyIdentifier);
            Assert.Equal((int)eBACnetPropertyIdentifier.COV_Increment, ai.COVIncrement.BACnetPropertyIdentifier);
            Assert.True(ai.PresentValue.DesignQualifiers.IsAssociable);
            Assert.True(ai.PresentValue.CommissioningQualifiers.ReadOnPoll);
            Assert.Equal(BACnetPropertyReferenceType.FXReference, ai.PresentValue.CompileQualifiers.ReferenceType);
            // Three qualifiers are packed into object arrays so one assertion checks them all,
            // with each boxed element compared by Equals.
            Assert.Equal(new object[] { BACnetTypes.Enum, 1, BACnetConformanceCode.R },
                new object[] { ai.Units.CompileQualifiers.ValueType, ai.Units.CompileQualifiers.Length, ai.Units.GenericQualifiers.ConformanceCode });
            Assert.Equal(BACnetPropertyUIType.LIST, ai.Units.CommissioningQualifiers.UIType);
        }

        [Fact]
        public void EveryObjectTypeGeneratesWithItsTypeCodeAndOneIdentifierPerProperty()
        {
            // types and codes are parallel arrays, so a type added here needs its code at the same
            // index in the array below.
            Type[] types = { typeof(AnalogInput), typeof(AnalogOutput), typeof(AnalogValue), typeof(BinaryInput),
                typeof(BinaryOutput), typeof(BinaryValue), typeof(Calendar), typeof(Device), typeof(EventEnrollment),
                typeof(File), typeof(MultiStateValue), typeof(NotificationClass), typeof(Schedule) };
            eBACnetObjectTypes[] codes = { eBACnetObjectTypes.AI, eBACnetObjectTypes.AO, eBACnetObjectTypes.AV,
                eBACnetObjectTypes.BI, eBACnetObjectTypes.BO, eBACnetObjectTypes.BV, eBACnetObjectTypes.Calendar,
                eBACnetObjectTypes.Device, eBACnetObjectTypes.EventEnrollment, eBACnetObjectTypes.File,
                eBACnetObjectTypes.MSV, eBACnetObjectTypes.NotificationClass, eBACnetObjectTypes.Schedule };
            CoreGenerator gen = new CoreGenerator();
            for (int i = 0; i < types.Length; i++)
                CheckObject(gen, types[i], codes[i]);
        }

        /// <summary>
        /// Every public property of the object type is read by reflection and cast to
        /// BACnetProperty, so a property of any other type makes the cast throw. HashSet.Add
        /// returns false on a repeated identifier, which fails the test and names the property.
        /// </summary>
        static void CheckObject(CoreGenerator gen, Type objectType, eBACnetObjectTypes code)
        {
            BACnetObject obj = gen.Generate(objectType);

            Assert.Equal(((int)code).ToString(), obj.ObjectType.Value);
            HashSet<int> ids = new HashSet<int>();
            // The compiled properties may not overlap in the object's record (the BACnet compiler
            // rejects a position behind the bytes already written).
            int end = 0;
            List<BACnetProperty> compiled = new List<BACnetProperty>();
            foreach (PropertyInfo pi in objectType.GetProperties())
            {
                BACnetProperty p = (BACnetProperty)pi.GetValue(obj, null);
                Assert.True(ids.Add(p.BACnetPropertyIdentifier), pi.Name);
                if (p.CompileQualifiers.ToBeCompiled)
                    compiled.Add(p);
            }
            // Sorting by CDBOrder lets the loop below walk the compiled properties in their record
            // order.
            compiled.Sort(delegate(BACnetProperty a, BACnetProperty b) { return a.CompileQualifiers.CDBOrder.CompareTo(b.CompileQualifiers.CDBOrder); });
            foreach (BACnetProperty p in compiled)
            {
                // No property may start before position 10 or before the end of the previous one.
                // For example, a property at 10 with Length 4 sets end to 14, and one with Length
                // 0 is still counted as one byte, setting end to 11.
                Assert.True(p.CompileQualifiers.CDBOrder >= Math.Max(end, 10), p.GetType().Name);
                end = p.CompileQualifiers.CDBOrder + Math.Max(p.CompileQualifiers.Length, 1);
            }
        }

        [Fact]
        public void GetLocStringFindsTheUnitByNumberAndNamesAMissingOne()
        {
            CoreGenerator gen = new CoreGenerator();

            Assert.Equal("degrees Celsius", gen.GetLocString(eBACnetEngineeringUnits.degreesCelsius));
            Assert.Equal("percent relative humidity", gen.GetLocString(eBACnetEngineeringUnits.percentRelativeHumidity));
            // Assert.Throws requires exactly XPathException, and the message must contain the
            // missing number 999.
            XPathException e = Assert.Throws<XPathException>(() => gen.GetLocString((eBACnetEngineeringUnits)999));
            Assert.Contains("999", e.Message);
        }
    }

    public class TypesUtilityTests
    {
        [Fact]
        public void GetValueConvertsTextToTheRequestedType()
        {
            // Elements are compared as boxed objects by Equals, so expected values carry the exact
            // type: 12m and not 12, and (ushort)65535. For DateTime the test expects the text
            // "abc" back unchanged.
            Assert.Equal(new object[] { false, true, 12m, (ushort)65535, 2.5, "abc" }, new object[] {
                TypesUtility.GetValue(typeof(bool), "0"), TypesUtility.GetValue(typeof(bool), "1"),
                TypesUtility.GetValue(typeof(decimal), "12"), TypesUtility.GetValue(typeof(ushort), "65535"),
                TypesUtility.GetValue(typeof(double), "2.5"), TypesUtility.GetValue(typeof(DateTime), "abc") });
            // The word false, in either case, and an empty string give false, as "0" does.
            Assert.Equal(new object[] { false, false, false }, new object[] { TypesUtility.GetValue(typeof(bool), "false"),
                TypesUtility.GetValue(typeof(bool), "False"), TypesUtility.GetValue(typeof(bool), "") });
            // 256 is out of byte range, and the conversion is expected to throw and not wrap.
            Assert.Throws<OverflowException>(() => TypesUtility.GetValue(typeof(byte), "256"));
            // A decimal keeps its fraction.
            Assert.Equal(2.5m, TypesUtility.GetValue(typeof(decimal), "2.5"));
        }

        [Fact]
        public void DeserializeFillsTheFieldsInOrderAndRejectsBadText()
        {
            BACnetDate date = new BACnetDate();
            // The four comma-separated fields fill year minus 1900, month, day of the month and
            // day of the week, in that order.
            Assert.True(date.Deserialize("108,5,17,6"));
            Assert.Equal(new byte[] { 108, 5, 17, 6 }, new[] { date.YearMinus1900, date.Month, date.DayOfTheMonth, date.DayOfTheWeek });

            BACnetStatusFlags flags = new BACnetStatusFlags();
            Assert.True(flags.Deserialize("1,0,0,1"));
            Assert.Equal(new[] { true, false, false, true }, new[] { flags.InAlarm, flags.Fault, flags.Overridden, flags.OutOfService });

            BACnetAddress address = new BACnetAddress();
            Assert.True(address.Deserialize("5,12"));
            Assert.Equal(new object[] { (ushort)5, (byte)12 }, new object[] { address.Network_Number, address.MAC_Address });
            // 300 does not fit the byte MAC address, and Deserialize reports this with false
            // instead of throwing.
            Assert.False(address.Deserialize("5,300"));
            // For this two-field text BACnetTime is expected to return false.
            Assert.False(new BACnetTime().Deserialize("13,45"));
        }
    }
}
