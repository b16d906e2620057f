/*
 * Builds a skin with two tabs, each wrapping one EditableUnit built on the skin's ConditionStore.
 * Each unit exposes typed properties whose getters and setters call Read and Write with the
 * property name and an n2 point address. The attributes on each property give its display text,
 * its limits and units, its converter and its refresh period.
 */
using System;
using System.ComponentModel;
using JALBERIO.Skin.Core;

namespace JALBERIO
{
    /// <summary>
    /// The commissioning skin of the N2 sample (AHUSampleN2.apd) on its FX15: the supply air (setpoint
    /// and supply temperature, N2 region 5) and the HVAC mode (region 6), read from the device every
    /// second (NoCache) and written to it.
    /// </summary>
    public class MainSkin : SkinBase
    {
        public override void Initialize()
        {
            base.Initialize("1.0.0.0", "1.0.0.0", "JALBERIO", "{0B5E3F0C-2D41-4C7A-9E0B-5A1D7C3E2F40}");
            // Both units get the same ConditionStore from the skin. The tab order follows the
            // order of the Add calls.
            Tabs.Add(new UnitTab(new SupplyUnit(ConditionStore), "Supply", "Supply air", "Setpoint and supply temperature"));
            Tabs.Add(new UnitTab(new ModeUnit(ConditionStore), "Mode", "Operating mode", "HVAC mode of the unit"));
        }
    }

    public class UnitTab : Tab
    {
        public UnitTab(EditableUnit unit, string name, string description, string details)
            : base(name, description, details, (int)TabModel.Standard)
        {
            SetEditableUnit(unit);
        }
    }

    public class SupplyUnit : EditableUnit
    {
        /// <summary>
        /// Each address constant is used twice: in the DisplayDetails attribute and in Read/Write.
        /// Changing it in one place changes both.
        /// </summary>
        internal const string SETPOINT = "n2://point?r=5&p=3";
        internal const string SUPPLY = "n2://point?r=5&p=1";

        public SupplyUnit(ConditionStore store) : base(store) { }

        /// <summary>
        /// These names are exactly the property names declared below.
        /// </summary>
        protected override string[] GetPropertiesOrder() { return new string[] { "Setpoint", "Supply" }; }

        [DisplayDetails(SupplyUnit.SETPOINT, "Setpoint", false, null, false)]
        [Primary(-40, 100, 0.1, 1, false, "°C")]
        [Secondary(-40, 212, 0.1, 1, false, "°F")]
        [TypeConverter(typeof(FloatConverter))]
        [NoCache(1000)]
        public float Setpoint
        {
            // Read returns an object; Convert.ToSingle turns any convertible numeric or string
            // result into a float.
            get { return Convert.ToSingle(Read("Setpoint", SETPOINT)); }
            set { Write("Setpoint", SETPOINT, value); }
        }

        [DisplayDetails(SupplyUnit.SUPPLY, "Supply temperature", true, null, false)]
        [Primary(-40, 100, 0.1, 1, false, "°C")]
        [Secondary(-40, 212, 0.1, 1, false, "°F")]
        [TypeConverter(typeof(FloatConverter))]
        [NoCache(1000)]
        public float Supply
        {
            // There is no setter, so Supply can only be read from the device.
            get { return Convert.ToSingle(Read("Supply", SUPPLY)); }
        }
    }

    /// <summary>
    /// The states of SNVT_hvac_mode.
    /// </summary>
    public enum HvacMode
    {
        /// <summary>
        /// The numbers are the values carried on the wire: the getter casts the point value to this
        /// enum, and the setter casts the enum back to int.
        /// </summary>
        Auto = 0,
        Heat = 1,
        MorningWarmup = 2,
        Cool = 3,
        NightPurge = 4,
        PreCool = 5,
        Off = 6,
        Test = 7,
        EmergencyHeat = 8,
        FanOnly = 9
    }

    public class ModeUnit : EditableUnit
    {
        internal const string HVAC_MODE = "n2://point?r=6&p=0";

        public ModeUnit(ConditionStore store) : base(store) { }

        protected override string[] GetPropertiesOrder() { return new string[] { "HvacMode" }; }

        [DisplayDetails(ModeUnit.HVAC_MODE, "HVAC mode", false, null, false)]
        [NoCache(1000)]
        public HvacMode HvacMode
        {
            // The enum cast does not check the range. A point value of 12 gives (HvacMode)12,
            // which has no name.
            get { return (HvacMode)Convert.ToInt32(Read("HvacMode", HVAC_MODE)); }
            // For example, HvacMode.Cool writes the integer 3 to region 6, point 0.
            set { Write("HvacMode", HVAC_MODE, (int)value); }
        }
    }
}
