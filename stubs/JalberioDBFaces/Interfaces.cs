// Stand-in for the JalberioDBFaces type library: the interfaces of FX Builder's application objects that 062 and 064 read.
using System.Collections;

namespace JalberioDBFaces
{
    public enum eDIRECTION
    {
        eDIRECTION_INPUT,
        eDIRECTION_OUTPUT
    }

    public interface ISNVTType
    {
        string ID { get; }
    }

    public interface ICompatibleSNVT
    {
        string ID { get; }
    }

    public interface ICompatibleSNVTs : IEnumerable
    {
    }

    public interface IState
    {
        string Name { get; }
        double Value { get; }
    }

    public interface ITypeOverride
    {
        string OverridingType { get; }
        IEnumerable States { get; }
    }

    public interface IOverridableItem
    {
        ITypeOverride TypeOverride { get; }
    }

    public interface IFields : IEnumerable
    {
    }

    public interface IField : IOverridableItem
    {
        ISNVTType SNVTType { get; }
        string Value { get; }
        IFields Fields { get; }
    }

    /// <summary>
    /// An item others link to, known by its global key.
    /// </summary>
    public interface ISubItemConnable
    {
        string GlobalKey { get; }
    }

    public interface INetworkVariable : ISubItemConnable, IOverridableItem
    {
        string Name { get; }
        ISNVTType SNVTType { get; }
        eDIRECTION Direction { get; }
        string ExtendedKey { get; }
        string PointKey { get; }
        ICompatibleSNVTs AvailableTypes { get; }
        double XPosition { get; }
        double YPosition { get; }
        IFields Fields { get; }
        bool IsConnected { get; }
        ISubItemConnable LinkedSource { get; }
    }

    public interface IConfigProperty : ISubItemConnable, IOverridableItem
    {
        string Name { get; }
        string Value { get; }
        ISNVTType SNVTType { get; }
        string ExtendedKey { get; }
        string PointKey { get; }
        ICompatibleSNVTs AvailableTypes { get; }
        double XPosition { get; }
        double YPosition { get; }
        IFields Fields { get; }
        bool IsConnected { get; }
    }

    public interface IProfile
    {
        IEnumerable NVs { get; }
        IEnumerable CPs { get; }
    }

    public interface IInput
    {
        string ExtendedKey { get; }
        bool IsConnected { get; }
    }

    public interface IOutput
    {
        string Name { get; }
        ISNVTType SNVTType { get; }
        string ExtendedKey { get; }
        bool IsDisplayable { get; }
        bool IsConnected { get; }
    }

    public interface IMacroItem
    {
        ICompatibleSNVTs AvailableTypes { get; }
    }

    public interface IDisplayItem
    {
        IFields Fields { get; }
    }

    public interface IInternalLink
    {
        string InternalLinkedItem { get; }
    }

    public interface IMacroInput
    {
        string Name { get; }
        ISNVTType SNVTType { get; }
        bool IsExplicitCP { get; }
        string ExplicitCPValue { get; }
        bool IsStruct { get; }
        ISubItemConnable LinkedSource { get; }
    }

    public interface IMacroOutput
    {
        string Name { get; }
        ISNVTType SNVTType { get; }
        ISubItemConnable LinkedTarget { get; }
        IInternalLink InternalLink { get; }
    }

    public interface IAppObject
    {
        string UniqueIDString { get; }
        string Description { get; }
        string Category { get; }
        string UserName { get; }
        string ExtendedKey { get; }
        bool IsHidden { get; }
        IEnumerable Outputs { get; }
    }

    public interface IMacro
    {
        IEnumerable AppObjects { get; }
        IEnumerable MacroInputs { get; }
        IEnumerable MacroOutputs { get; }
    }

    public interface IConfiguration
    {
        string Name { get; }
        IEnumerable AppObjects { get; }
    }

    public interface IConfigurationClass : IConfiguration
    {
    }

    public interface IDevice
    {
        string Name { get; }
        string FwVersion { get; }
        string GlobalKey { get; }
        IConfiguration Configuration { get; }
    }

    public interface IDevices : IEnumerable
    {
    }

    /// <summary>
    /// FX Builder's call-back: how many of its parts use the item (bits), asked before the plug-in deletes it.
    /// </summary>
    public interface ICbkServer
    {
        int IsItemUsed(ref string strItemKey);
    }
}
