// Stand-in for the JalberioDBFaces type library: its application objects, filled by the host (examples/FxBuilderHost).
using System.Collections;
using System.Collections.Generic;

namespace JalberioDBFaces
{
    public class SNVTType : ISNVTType, ICompatibleSNVT
    {
        public SNVTType(string id) { ID = id; }
        public string ID { get; set; }
    }

    public class CompatibleSNVTs : List<ICompatibleSNVT>, ICompatibleSNVTs
    {
    }

    public class Fields : List<IField>, IFields
    {
    }

    public class State : IState
    {
        public State(string name, double value) { Name = name; Value = value; }
        public string Name { get; set; }
        public double Value { get; set; }
    }

    public class TypeOverride : ITypeOverride
    {
        public TypeOverride() { OverridingType = "ENUM"; States = new List<IState>(); }
        public string OverridingType { get; set; }
        public List<IState> States { get; private set; }
        IEnumerable ITypeOverride.States { get { return States; } }
    }

    public class NetworkVariable : INetworkVariable
    {
        public NetworkVariable() { AvailableTypes = new CompatibleSNVTs(); IsConnected = true; }
        public string Name { get; set; }
        public ISNVTType SNVTType { get; set; }
        public eDIRECTION Direction { get; set; }
        public string ExtendedKey { get; set; }
        public string GlobalKey { get { return ExtendedKey; } }
        public string PointKey { get; set; }
        public CompatibleSNVTs AvailableTypes { get; private set; }
        ICompatibleSNVTs INetworkVariable.AvailableTypes { get { return AvailableTypes; } }
        public double XPosition { get; set; }
        public double YPosition { get; set; }
        public IFields Fields { get; set; }
        public bool IsConnected { get; set; }
        public ISubItemConnable LinkedSource { get; set; }
        public ITypeOverride TypeOverride { get; set; }
    }

    public class ConfigProperty : IConfigProperty
    {
        public ConfigProperty() { AvailableTypes = new CompatibleSNVTs(); IsConnected = true; }
        public string Name { get; set; }
        public string Value { get; set; }
        public ISNVTType SNVTType { get; set; }
        public string ExtendedKey { get; set; }
        public string GlobalKey { get { return ExtendedKey; } }
        public string PointKey { get; set; }
        public CompatibleSNVTs AvailableTypes { get; private set; }
        ICompatibleSNVTs IConfigProperty.AvailableTypes { get { return AvailableTypes; } }
        public double XPosition { get; set; }
        public double YPosition { get; set; }
        public IFields Fields { get; set; }
        public bool IsConnected { get; set; }
        public ITypeOverride TypeOverride { get; set; }
    }

    public class Profile : IProfile
    {
        public Profile() { NVs = new List<INetworkVariable>(); CPs = new List<IConfigProperty>(); }
        public List<INetworkVariable> NVs { get; private set; }
        public List<IConfigProperty> CPs { get; private set; }
        IEnumerable IProfile.NVs { get { return NVs; } }
        IEnumerable IProfile.CPs { get { return CPs; } }
    }

    public class Output : IOutput
    {
        public string Name { get; set; }
        public ISNVTType SNVTType { get; set; }
        public string ExtendedKey { get; set; }
        public bool IsDisplayable { get; set; }
        public bool IsConnected { get; set; }
    }

    /// <summary>
    /// An input of a macro: an explicit CP holds its value, the others are linked to the item that feeds them.
    /// </summary>
    public class MacroInput : IMacroInput, IMacroItem, IInput, IDisplayItem, ISubItemConnable
    {
        public MacroInput() { AvailableTypes = new CompatibleSNVTs(); }
        public string Name { get; set; }
        public ISNVTType SNVTType { get; set; }
        public bool IsExplicitCP { get; set; }
        public string ExplicitCPValue { get; set; }
        public bool IsStruct { get { return Fields != null; } }
        public ISubItemConnable LinkedSource { get; set; }
        public CompatibleSNVTs AvailableTypes { get; private set; }
        ICompatibleSNVTs IMacroItem.AvailableTypes { get { return AvailableTypes; } }
        public string ExtendedKey { get; set; }
        public string GlobalKey { get { return ExtendedKey; } }
        public bool IsConnected { get { return LinkedSource != null; } }
        public IFields Fields { get; set; }
    }

    public class MacroOutput : IMacroOutput, IMacroItem, IOutput, ISubItemConnable
    {
        public MacroOutput() { AvailableTypes = new CompatibleSNVTs(); }
        public string Name { get; set; }
        public ISNVTType SNVTType { get; set; }
        public ISubItemConnable LinkedTarget { get; set; }
        public IInternalLink InternalLink { get; set; }
        public CompatibleSNVTs AvailableTypes { get; private set; }
        ICompatibleSNVTs IMacroItem.AvailableTypes { get { return AvailableTypes; } }
        public string ExtendedKey { get; set; }
        public string GlobalKey { get { return ExtendedKey; } }
        public bool IsDisplayable { get; set; }
        public bool IsConnected { get { return LinkedTarget != null; } }
    }

    public class AppObject : IAppObject
    {
        public string UniqueIDString { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
        public string UserName { get; set; }
        public string ExtendedKey { get; set; }
        public bool IsHidden { get; set; }
        public List<IOutput> Outputs { get; set; }
        IEnumerable IAppObject.Outputs { get { return Outputs; } }
    }

    public class Macro : AppObject, IMacro
    {
        public Macro() { AppObjects = new List<IAppObject>(); MacroInputs = new List<IMacroInput>(); MacroOutputs = new List<IMacroOutput>(); }
        public List<IAppObject> AppObjects { get; private set; }
        public List<IMacroInput> MacroInputs { get; private set; }
        public List<IMacroOutput> MacroOutputs { get; private set; }
        IEnumerable IMacro.AppObjects { get { return AppObjects; } }
        IEnumerable IMacro.MacroInputs { get { return MacroInputs; } }
        IEnumerable IMacro.MacroOutputs { get { return MacroOutputs; } }
    }

    public class ConfigurationClass : IConfigurationClass
    {
        public ConfigurationClass() { AppObjects = new List<IAppObject>(); }
        public string Name { get; set; }
        public List<IAppObject> AppObjects { get; private set; }
        IEnumerable IConfiguration.AppObjects { get { return AppObjects; } }
    }

    public class Device : IDevice
    {
        public Device() { Configuration = new ConfigurationClass(); }
        public string Name { get; set; }
        public string FwVersion { get; set; }
        public string GlobalKey { get; set; }
        public ConfigurationClass Configuration { get; private set; }
        IConfiguration IDevice.Configuration { get { return Configuration; } }
    }

    public class Devices : List<IDevice>, IDevices
    {
    }
}
