using System;
using System.ComponentModel;
using JALBERIO.Skin.Core;

namespace JALBERIO
{
    /// <summary>
    /// The AHU template's skin: the comfort setpoint, the HVAC mode and the fan switch (its permanent
    /// network CPs, by their index among the permanent items), and a summary of setpoint and mode.
    /// </summary>
    public class MainSkin : SkinBase
    {
        /// <summary>
        /// The template's application token (its network profile's hash).
        /// </summary>
        private const string APPLICATION_ID = "810ed7e8707cf3b22455d9377232cbb44d9be4a96912a1d5030bf16afb54a0b4";

        public override void Initialize()
        {
            base.Initialize("1.0.0.0", "1.0.0.0", "JALBERIO", APPLICATION_ID);
            Tabs.Add(new UnitTab(new ComfortUnit(ConditionStore), "Comfort", "Comfort temperature", "Setpoint of the supply air", TabModel.Standard));
            Tabs.Add(new UnitTab(new ModeUnit(ConditionStore), "Mode", "Operating mode", "HVAC mode of the unit", TabModel.Standard));
            Tabs.Add(new UnitTab(new FanUnit(ConditionStore), "Fan", "Supply fan", "Fan switch", TabModel.Standard));
            Tabs.Add(new UnitTab(new SummaryUnit(ConditionStore), "Summary", "AHU settings", "Setpoint and mode", TabModel.Summary));
            // The fan switch (SNVT_switch) is shown as Off/On through the value converter plug-in.
            CustomEnumsFactory.Load("switch2enu_on_off", FanUnit.FAN_SWITCH);
        }
    }

    public class UnitTab : Tab
    {
        public UnitTab(EditableUnit unit, string name, string description, string details, TabModel model)
            : base(name, description, details, (int)model)
        {
            SetEditableUnit(unit);
        }
    }

    public class ComfortUnit : EditableUnit
    {
        /// <summary>
        /// The index must match the CP's position; the mode and fan units use 1 and 2.
        /// </summary>
        internal const string SETPOINT = "apd://cp?index=0&id=nciSetpoint";

        public ComfortUnit(ConditionStore store) : base(store) { }

        /// <summary>
        /// The names listed must equal the property names, as they are also the first argument of
        /// Read and Write.
        /// </summary>
        protected override string[] GetPropertiesOrder() { return new string[] { "Setpoint" }; }

        /// <summary>
        /// The Secondary bounds are the Primary ones in °F: 10 °C is 50 °F and 30 °C is 86 °F.
        /// </summary>
        [DisplayDetails(ComfortUnit.SETPOINT, "Comfort setpoint", false, null, false)]
        [Primary(10, 30, 0.5, 1, false, "°C")]
        [Secondary(50, 86, 1, 0, false, "°F")]
        [TypeConverter(typeof(FloatConverter))]
        public float Setpoint
        {
            // Read returns an object, so the stored value is converted to float here rather than
            // cast.
            get { return Convert.ToSingle(Read("Setpoint", SETPOINT)); }
            set { Write("Setpoint", SETPOINT, value); }
        }
    }

    /// <summary>
    /// The states of SNVT_hvac_mode the unit offers.
    /// </summary>
    public enum HvacMode
    {
        /// <summary>
        /// Values 7 and 8 are not listed; FanOnly is 9.
        /// </summary>
        Auto = 0,
        Heat = 1,
        MorningWarmup = 2,
        Cool = 3,
        NightPurge = 4,
        PreCool = 5,
        Off = 6,
        FanOnly = 9
    }

    public class ModeUnit : EditableUnit
    {
        internal const string HVAC_MODE = "apd://cp?index=1&id=nciHvacMode";

        public ModeUnit(ConditionStore store) : base(store) { }

        protected override string[] GetPropertiesOrder() { return new string[] { "HvacMode" }; }

        [DisplayDetails(ModeUnit.HVAC_MODE, "HVAC mode", false, null, false)]
        public HvacMode HvacMode
        {
            // The cast accepts any integer, so a stored 7 becomes an unnamed HvacMode instead of
            // throwing.
            get { return (HvacMode)Convert.ToInt32(Read("HvacMode", HVAC_MODE)); }
            // The value is written as its integer code, not as the enum name.
            set { Write("HvacMode", HVAC_MODE, (int)value); }
        }
    }

    /// <summary>
    /// The states switch2enu_on_off gives a switch.
    /// </summary>
    public enum FanState
    {
        Off = 0,
        On = 1,
        Invalid = 2
    }

    public class FanUnit : EditableUnit
    {
        /// <summary>
        /// The same URI is handed to CustomEnumsFactory.Load in Initialize, so changing it here
        /// also moves the Off/On mapping.
        /// </summary>
        internal const string FAN_SWITCH = "apd://cp?index=2&id=nciFanSwitch";

        public FanUnit(ConditionStore store) : base(store) { }

        protected override string[] GetPropertiesOrder() { return new string[] { "Fan" }; }

        [DisplayDetails(FAN_SWITCH, "Supply fan", false, null, false)]
        public FanState Fan
        {
            get { return (FanState)Convert.ToInt32(Read("Fan", FAN_SWITCH)); }
            set { Write("Fan", FAN_SWITCH, (int)value); }
        }
    }

    public class SummaryUnit : EditableUnit
    {
        public SummaryUnit(ConditionStore store) : base(store) { }

        /// <summary>
        /// The tab shows Setpoint first, then HvacMode.
        /// </summary>
        protected override string[] GetPropertiesOrder() { return new string[] { "Setpoint", "HvacMode" }; }

        /// <summary>
        /// These attributes repeat ComfortUnit's, so change both together to keep the two tabs
        /// showing the same limits.
        /// </summary>
        [DisplayDetails(ComfortUnit.SETPOINT, "Comfort setpoint", false, null, false)]
        [Primary(10, 30, 0.5, 1, false, "°C")]
        [Secondary(50, 86, 1, 0, false, "°F")]
        [TypeConverter(typeof(FloatConverter))]
        public float Setpoint
        {
            get { return Convert.ToSingle(Read("Setpoint", ComfortUnit.SETPOINT)); }
            set { Write("Setpoint", ComfortUnit.SETPOINT, value); }
        }

        [DisplayDetails(ModeUnit.HVAC_MODE, "HVAC mode", false, null, false)]
        public HvacMode HvacMode
        {
            get { return (HvacMode)Convert.ToInt32(Read("HvacMode", ModeUnit.HVAC_MODE)); }
            set { Write("HvacMode", ModeUnit.HVAC_MODE, (int)value); }
        }
    }
}
