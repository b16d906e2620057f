using JALBERIO.Skin.Core;

// CustomEnumsFactory creates the converter named here when a skin loads "switch2enu_on_off".
[assembly: EntryPoint("JALBERIO.Skin.Core.ValueConverters.Switch2EnuOnOffConverter")]
