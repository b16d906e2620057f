/*
 * These are the shared contracts of the application model. They are the interfaces, enums and one
 * constants class through which parsing, building, device applications and compilation exchange
 * data. During parsing, the Data builder interfaces receive content piece by piece: each Add call
 * returns an IHandle that later calls pass back to attach children, and GetResult hands over the
 * assembled part. An IApplication gets its parts through its Load methods, because its part
 * properties have no setters. The compiler factory turns an IApplication into an
 * IApplicationCompiler, whose results can be an XmlNode or an object such as an IFwDatabase. That
 * database is reached as areas, eDBArea, holding tables keyed by ITableKey and eDBTable. The
 * CommPro manager builds and saves N2 and BACnet variants, either from a file with a parse context
 * or from raw bytes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Network;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Items;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Events;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Units;
using JALBERIO.Common.DeviceNetwork;
using JALBERIO.Common.Conditions;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Generics;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Attributes;
using JALBERIO.Common.Application.Compiler;

using System.ComponentModel;
using System.Xml;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.Common.Application.CommPro
{
    /// <summary>
    /// This is the read-only view shared by the N2 and BACnet CommPro variants. It has no setters,
    /// so its values can only be filled by the class that implements it, typically through the
    /// manager's Build methods.
    /// </summary>
    public interface ICommProApplication
    {
        string ApplicationExport { get; }
        string DisplayExport { get; }
        /// <summary>
        /// This uses the same eCDBApplicationFormat type that IApplication.CDBFormat and
        /// IFwDatabase.DBFormat return, so formats from the three sources can be compared directly.
        /// </summary>
        JALBERIO.Common.Types.eCDBApplicationFormat CDBFormat { get; }
        JALBERIO.Common.Network.INetworkProfile NetworkProfile { get; }
        IDeviceApplications DeviceApplications { get; }
        /// <summary>
        /// IApplicationTokens declares an ApplicationToken with the same signature, but this
        /// interface does not inherit it. A CommPro application can be used as IApplicationTokens
        /// only if its class implements both interfaces.
        /// </summary>
        string ApplicationToken { get; }
    }

    /// <summary>
    /// The N2 variant adds only a protocol profile typed as IN2FXProfile. It sits next to the
    /// general NetworkProfile inherited from the base interface.
    /// </summary>
    public interface ICommProApplicationN2 : ICommProApplication
    {
        JALBERIO.Common.Network.N2.IN2FXProfile ProtocolProfile { get; }
    }

    /// <summary>
    /// The BACnet variant adds a read-only file name and ExportStream, which returns the
    /// application as a byte array. The N2 variant has no such member.
    /// </summary>
    public interface ICommProApplicationBACnet : ICommProApplication
    {
        string FileName { get; }

        byte[] ExportStream();
    }

    /// <summary>
    ///     This is the interface that must be implemented by an application manager that will be used to to create the 
    ///     CommPro application.
    /// </summary>
    public interface ICommProApplicationManager
    {
        /// <summary>
        ///     Parse an N2 CommPro application file
        /// </summary>
        /// <param name="oParseContext"></param>
        /// <returns></returns>
        ICommProApplicationN2 BuildCommProApplicationN2(string strFileName, JALBERIO.Common.Application.Data.IParseContext oParseContext, JALBERIO.Common.Application.Data.IParseEventHandler oParseEventHandler);
        /// <summary>
        /// This byte-array overload takes no parse context and no parse event handler. Anything a
        /// caller would report or receive through those during a file parse has no channel here.
        /// </summary>
        ICommProApplicationN2 BuildCommProApplicationN2(byte[] stream);
        /// <summary>
        /// The save takes the application plus an updated byte array and returns a byte array. The
        /// contract does not say whether the input array is changed in place, so callers should use
        /// the returned array.
        /// </summary>
        byte[] SaveCommProApplicationN2(ICommProApplicationN2 app, byte[] updatedStream);

        /// <summary>
        ///     Parse a BACnet CommPro application file
        /// </summary>
        /// <param name="oParseContext"></param>
        /// <returns></returns>
        ICommProApplicationBACnet BuildCommProApplicationBACnet(string strFileName, JALBERIO.Common.Application.Data.IParseContext oParseContext, JALBERIO.Common.Application.Data.IParseEventHandler oParseEventHandler);
        /// <summary>
        /// This is the raw-content BACnet build; like its N2 counterpart, it has no parse context
        /// or event handler.
        /// </summary>
        ICommProApplicationBACnet BuildCommProApplicationBACnet(byte[] stream);
        /// <summary>
        /// This mirrors SaveCommProApplicationN2 for the BACnet variant: the application goes in
        /// together with an updated byte array, and a byte array comes back.
        /// </summary>
        byte[] SaveCommProApplicationBACnet(ICommProApplicationBACnet app, byte[] updatedStream);
    }
}

namespace JALBERIO.Common.Application
{
    #region Parsing services

    /// <summary>
    /// For the Apd members, the numeric value equals the suffix: (int)eFileFormat.Apd5 is 5. Values
    /// 1 and 2 have no member, so casting them yields an unnamed value for which Enum.IsDefined
    /// returns false.
    /// </summary>
    public enum eFileFormat : int
    {
        Unknown = 0,
        Apd3 = 3,
        Apd4 = 4,
        Apd5 = 5,
        Apd6 = 6,

        // Members the callers use under these names.
        JCIXL = 7,
        /// <summary>
        /// The appended members continue the sequence at 7, 8 and 9. Apd (9) is a separate value
        /// from the numbered Apd3 to Apd6.
        /// </summary>
        WCIIaSsc5XP = 8,
        Apd = 9,
    }

    #endregion Parsing services

    #region Public Interfaces
    /// <summary>
    ///     This is the interface that must be implemented by an application manager that will be 
    ///     used to to create the Control Logic.
    /// </summary>
    public interface IApplicationBuilder
    {
        /// <summary>
        /// This is the builder's only member, so an implementation supplies just this conversion
        /// from a source string and an ApplicationParts value to one IApplication.
        /// </summary>
        IApplication BuildApplication(string source, ApplicationParts parts);
    }
        
    /// <summary>
    ///     This interface is responsible for common Application management services like:
    ///         - Serializing
    ///         - Serialized-Object Factory
    ///         - Parsing
    ///         - Updating
    ///         - Etc.
    /// </summary>
    [JALBERIO.Utilities.Attributes.Factory]
    public interface IApplicationFactory
    {
        /// <summary>
        /// Only a header is needed to create an application. The profile, address book, resources,
        /// services, firmware database, gateway devices and network structure come afterwards
        /// through IApplication's Load methods.
        /// </summary>
        IApplication CreateApplication(IApplicationHeader oHeader);
        /// <summary>
        /// This takes thirteen values in the same order as IApplicationHeaderBuilder.AddHeader.
        /// File version and last modification arrive as strings, but IApplicationHeader exposes
        /// them as Version and DateTime, so the implementation must convert them.
        /// </summary>
        IApplicationHeader CreateHeader(string strName, string strCategory, string strModel, string strDex, string strAuthor, string strCode, string strTool, eMeasureSystem MeasureSystem, string strDevice, string strFwVersion, string strFileVersion, string strLastModification, string sysLib);
        /// <summary>
        /// The key, user name, description and device match settable members of IDeviceApplication.
        /// No owning application is passed, so it has to be attached later through SetApplication.
        /// </summary>
        IDeviceApplication CreateDeviceApplication(string strKey, string strUserName, string strDescription, IDevice oDevice);
        /// <summary>
        /// A template starts from a header like a plain application. Its Guid, Revision and
        /// Conditions are get-only and arrive later through LoadTemplateInfo and LoadConditions.
        /// </summary>
        IApplicationTemplate CreateApplicationTemplate(IApplicationHeader oHeader);
        IDisplays CreateDisplaysContainer();

        /// <summary>
        /// Skin studio tokens are created from a network profile alone; no application or header is
        /// involved.
        /// </summary>
        Skin.ISkinStudioTokens CreateTokens(JALBERIO.Common.Network.INetworkProfile oNetProfile);
    }

    /// <summary>
    /// This enum has no Flags attribute, so combining values with | gives numbers that can collide
    /// with single members. For example, NVISupply | OutputSupply is 0x0003, which equals CPSupply.
    /// </summary>
    public enum eRefType
    {
        NVISupply = 0x0001,
        OutputSupply = 0x0002,
        CPSupply = 0x0003,
        DistribStructSupply = 0x0008,
        DistribArraySupply = 0x0009,
        DistribNVSupply = 0x0018,
        DistribCPSupply = 0x0019,
        DistribLocalLink = 0x001A,

        // Members the callers use under these names.
        rtNot_Available = 0x0000,
        /// <summary>
        /// The two rtPersistantConst members take 4 and 5, filling the unused values between
        /// CPSupply (3) and DistribStructSupply (8).
        /// </summary>
        rtPersistantConstSNVT = 0x0004,
        rtPersistantConstSCPT = 0x0005,
    }

    /// <summary>
    /// This factory is reached from IApplication.ApplicationElementFactory. It creates empty
    /// containers, items, labels, objects, macros, device and display applications, and network
    /// devices.
    /// </summary>
    public interface IApplicationElementsFactory
    {
        IApplication CreateEmptyApplication();
        /// <summary>
        /// The caller picks the concrete item interface as TItem. The constraint only requires that
        /// it derive from IApplicationItem, and the result comes back already typed as TItem.
        /// </summary>
        TItem CreateItem<TItem>(string name, IType oType, eDirection oDirection) where TItem : IApplicationItem;
        IGraphicLabel CreateLabel(string sText);

        //MacroElements
        IAppObject BuildObject(string SwId);
        IMacroObject CreateEmptyMacro();

        //Applications
        IDeviceApplication CreateEmptyDeviceApplication(IApplication oContainer, IDevice oDevice);
        /// <summary>
        /// This returns object rather than a display interface, so callers cast the result. That
        /// object is what the second CreateNetworkDevice overload accepts.
        /// </summary>
        object CreateEmptyDisplayApplication(IDeviceApplication oDevApp, IDisplayTemplate oDisplayTemplate, eFXDisplayMode oMode);
        INetworkDevice CreateNetworkDevice(INetworkFXDevice oParent, IDeviceApplication oDeviceApp);
        /// <summary>
        /// The two overloads differ only in their second parameter. An argument statically typed as
        /// IDeviceApplication binds to the previous overload, while one typed as object binds here,
        /// even if it holds a device application at run time.
        /// </summary>
        INetworkDevice CreateNetworkDevice(INetworkFXDevice oParent, object oDisplayApp);
    }

    #endregion Public Interfaces

    #region new ApplicationServices

    /// <summary>
    /// Every part property is get-only, and parts are installed through the matching Load methods.
    /// DeviceApplications, CDBFormat and ApplicationElementFactory have no Load method, and
    /// FileName is the only property with a setter.
    /// </summary>
    public interface IApplication
    {
        string Name { get; }
        Compiler.IFwDatabase FwDatabase { get; }
        IDeviceApplications DeviceApplications { get; }
        INetworkProfile NetworkProfile { get; }
        IAddressBook AddressBook { get; }
        IServices Services { get; }
        IHWResources Resources { get; }
        eCDBApplicationFormat CDBFormat { get; }
        IApplicationHeader Header { get; }
        INetworkStructure NetworkStructure { get; }
        IApplicationElementsFactory ApplicationElementFactory { get; }

        string FileName { get; set; }

        /// <summary>
        /// This installs the network profile. It is a different operation from
        /// IDeviceApplication.LoadProfile, which takes a per-device IProfile of device items.
        /// </summary>
        void LoadProfile(INetworkProfile NetProfile);
        void LoadHeader(IApplicationHeader header);
        void LoadAddressBook(IAddressBook oAddressBook);
        void LoadHwResources(IHWResources oHwResources);
        void LoadServices(IServices oServices);
        void LoadFwDatabase(Compiler.IFwDatabase oFwDatabase);
        /// <summary>
        /// The gateway devices are exposed as an IList. Callers can add or remove entries through
        /// it unless the implementation returns a read-only list.
        /// </summary>
        System.Collections.Generic.IList<Common.Devices.Gateway.IGatewayDevice> GatewayDevices { get; }
        void LoadGatewayDevices(System.Collections.Generic.IList<Common.Devices.Gateway.IGatewayDevice> oGatewayDeviceList);
        void LoadNetworkStructure(INetworkStructure oNetworkStructure);
    }


    /// <summary>
    /// A template is a full IApplication plus a Guid, a revision and a condition container, so any
    /// code taking IApplication also accepts a template.
    /// </summary>
    public interface IApplicationTemplate: IApplication
    {
        string Guid { get; }
        string Revision { get; }
        IConditionContainer Conditions { get; }

        void LoadConditions(IConditionContainer c);
        /// <summary>
        /// The revision comes first and the guid second, the reverse of the property order above.
        /// Both are strings, so swapped arguments compile without error.
        /// </summary>
        void LoadTemplateInfo(string revision, string guid);
    }

    /// <summary>
    /// This represents one device's part of an application. Its link back to the owning
    /// IApplication is set through SetApplication, and events, trends, objects and the item profile
    /// arrive through their Load methods.
    /// </summary>
    public interface IDeviceApplication
    {
        IApplication Application { get; }
        string Name { get; }
        string UserName { get; set; }
        string Description { get; set; }
        IDevice Device { get; set; }
        /// <summary>
        /// The address here is an int, while IDeviceNetworkStructureBuilder.AddDevice takes a byte.
        /// Casting a larger int to byte in an unchecked context keeps only the low byte, so 300
        /// becomes 44.
        /// </summary>
        int N2Address { get; set; }
        /// <summary>
        /// IOMs has no Load method. The list is exposed as an IList, so it can be filled through
        /// the property itself.
        /// </summary>
        System.Collections.Generic.IList<IIOMDevice> IOMs { get; }
        string Key { get; set; }
        IProfile<IDeviceItem> Profile { get; }
        IAppObjects AppObjects { get; }
        IDisplays Displays { get; }
        System.Collections.Generic.IList<IEvent> Events { get; }
        ITrendContainer TrendContainer { get; }

        /// <summary>
        /// The events are handed over as a plain list, the same shape IEventsBuilder.GetResult
        /// produces per string key.
        /// </summary>
        void LoadEvents( System.Collections.Generic.IList<IEvent> oEvents);
        void LoadTrends(ITrendContainer oTrendContainer);
        void LoadAppObjects( IAppObjects oAppObjects);
        void LoadProfile(IProfile<IDeviceItem> oProfile);

        /// <summary>
        /// The owning application is attached here because CreateDeviceApplication receives none.
        /// CreateEmptyDeviceApplication does take the container application as an argument.
        /// </summary>
        void SetApplication(IApplication oApplication);
    }

    /// <summary>
    /// This collection adds keyed lookup, Add and Remove on top of the read-only list. It also
    /// implements ICloneable, whose Clone returns object, so callers must cast the copy.
    /// </summary>
    public interface IDeviceApplications: JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceApplication>, ICloneable
    {
        /// <summary>
        /// This is a lookup by string key, next to whatever positional access the inherited list
        /// interface offers.
        /// </summary>
        IDeviceApplication this[string key] { get; }

        void Add(IDeviceApplication app);
        void Remove( IDeviceApplication app);
    }
    #endregion new ApplicationServices

    #region Application Header

    /// <summary>
    /// Only some header fields are settable. Code, LastModification, Device, FwVersion, GUUID and
    /// SysLib are get-only, so after creation through CreateHeader or AddHeader they cannot be
    /// changed through this interface.
    /// </summary>
    public interface IApplicationHeader
    {
        string Name { get; set; }
        string Category { get; set; }
        string Model { get; set; }
        string Description { get; set; }
        string Author { get; set; }
        string Code { get; }
        string Tool { get; set; }
        /// <summary>
        /// ToolVersion is not among CreateHeader's arguments; only the tool name is. It therefore
        /// has to be assigned through this setter after the header exists.
        /// </summary>
        Version ToolVersion { get; set; }
        /// <summary>
        /// This is the same eMeasureSystem that CreateHeader receives as MeasureSystem and that
        /// ICFMUnitOfMeasureSynchronizable is told about when it changes.
        /// </summary>
        JALBERIO.Common.UoM.eMeasureSystem UnitSystem { get; set; }
        Version FileVersion { get; set; }
        /// <summary>
        /// This is a DateTime here, but both CreateHeader and AddHeader receive it as the
        /// strLastModification string.
        /// </summary>
        DateTime LastModification { get; }
        string Device { get; }
        string FwVersion { get; }
        string GUUID { get; }
        string SysLib { get; }
    }

    #endregion Application Header
    /// <summary>
    /// This Interface allows access to the Application Tokens.
    /// </summary>
    public interface IApplicationTokens
    {
        string ApplicationToken { get; }
    }

    /// <summary>
    /// No values are given, so ServiceParameter is 0 and TrendParameter is 1, and
    /// default(eDisplayRefType) is ServiceParameter.
    /// </summary>
    public enum eDisplayRefType
    {
        ServiceParameter,
        TrendParameter,
    }

    /// <summary>
    /// IKeyRetriever interface is a helper for associating Applications Elements by key.
    /// </summary>
    public interface IKeyRetriever
    {
        /// <summary>
        /// The retriever is filled from several sources: the network profile, app objects, a device
        /// profile and single items. It then answers key lookups through GetItem and
        /// GetApplicationElement. LoadItem and UnloadItem let single items be added or dropped one
        /// at a time.
        /// </summary>
        void LoadNetworkProfile(INetworkProfile oNetworkProfile);
        /// <summary>
        /// The Parts flags choose which members of each app object are loaded: inputs, outputs,
        /// attributes or any combination.
        /// </summary>
        void LoadAppObjects(System.Collections.Generic.IEnumerable<IAppObject> oAppObjectList, eKeyRetrieverParts Parts);
        void LoadDeviceProfile(IProfile<IDeviceItem> oDeviceProfile);
        void LoadItem(IApplicationItem oAppItem);
        void UnloadItem(IApplicationItem oAppItem);
        /// <summary>
        /// The two lookups return different types. GetItem yields an IApplicationItem, and
        /// GetApplicationElement an IApplicationElement.
        /// </summary>
        IApplicationItem GetItem(string strKey);
        IApplicationElement GetApplicationElement(string strKey);
    }

    /// <summary>
    /// Retriever parts flags
    /// </summary>
    [Flags]
    public enum eKeyRetrieverParts
    {
        /// <summary>
        /// Each part takes its own bit, so combinations are sums: inputs plus attributes is 1 | 4 =
        /// 5. Test for a part with &amp;, or with HasFlag, rather than ==.
        /// </summary>
        None = 0,
        AppObjectInputs = 1 << 0,
        AppObjectOutputs = 1 << 1,
        AppObjectAttributes = 1 << 2,
        /// <summary>
        /// All is 1 | 2 | 4 = 7. A value such as 3 covers inputs and outputs but not attributes.
        /// </summary>
        All = AppObjectInputs | AppObjectOutputs | AppObjectAttributes,
    }
    /// <summary>
    /// Profile 
    /// </summary>
    public interface IProfile<T> : ICloneable where T : JALBERIO.Common.Items.IApplicationItem
    {
        /// <summary>
        /// Items are exposed as two read-only lists, volatile and permanent. AddItem has no
        /// argument choosing between them, so the target list is decided inside the implementation.
        /// </summary>
        string Name { get; }
        string Description { get; }
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> VolatilesItems { get; }
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<T> PermanentItems { get; }
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Objects.Items.IMacroAttribute> Attributes { get; }
        void AddItem(T item);
        void RemoveItem(T item);
        /// <summary>
        /// Removal works by item or by key, and RetrieveItem also looks up by key, so the key is
        /// the identity used across these members.
        /// </summary>
        void RemoveItem(string key);
        T RetrieveItem(string key);
        /// <summary>
        /// Attributes have their own list and their own add and remove methods. They are typed as
        /// IMacroAttribute regardless of T.
        /// </summary>
        void AddAttribute(JALBERIO.Common.Objects.Items.IMacroAttribute oAtt);
        void RemoveAttribute(JALBERIO.Common.Objects.Items.IMacroAttribute oAtt);
    }
}

namespace JALBERIO.Common.Application.ConfiguarableMethod
{
    /// <summary>
    /// Configurable Method Interface Extension
    /// </summary>
    public interface ICFMSynchronizable: ICFMUnitOfMeasureSynchronizable
    {
        /// <summary>
        /// Called when an item was retrieved from a project
        /// </summary>
        /// <param name="oItem"></param>
        void SynchronizeOnItemExtraction(IApplicationItem oItem);

        /// <summary>
        /// Called when a macroobject or XT object or XPn object was retrieved from a project
        /// </summary>
        /// <param name="oElement"></param>
        void SynchronizeOnObjectExtraction(IApplicationElement oElement);
    }

    /// <summary>
    /// This carries one callback for measure system changes. ICFMSynchronizable inherits it, so any
    /// class implementing the extraction callbacks must also implement this one.
    /// </summary>
    public interface ICFMUnitOfMeasureSynchronizable
    {
        /// <summary>
        /// Called when the measure system changes
        /// </summary>
        /// <param name="uom"></param>
        void SynchronizeOnUomMeasureChanging(eMeasureSystem uom);
    }

    public interface ICFMPlcExtension
    {
        /// <summary>
        /// The default value of an input is returned as an IValue.
        /// </summary>
        IValue GetInputDefaultvalue(IInput oInput);
    }
}


namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Address Book Builder interface
    /// </summary>
    public interface IAddressBookBuilder : IUnknownBuilder
    {
        /// <summary>
        /// The address book build starts here. The returned group handle is what AddContact needs,
        /// and GetResult yields the finished IAddressBook.
        /// </summary>
        IHandle<IGroup> AddAddressBook(string strDeviceID, string strDevFwVersion);

        /// <summary>
        /// A contact is attached to a group by the handle an earlier AddAddressBook or AddGroup
        /// call returned, not by the group's key.
        /// </summary>
        IHandle<IContact> AddContact(IHandle<IGroup> oHandleGroup, string strKey, string strName);

        /// <summary>
        /// Groups can be created by index alone or by key and name; both overloads return a handle
        /// usable by AddContact.
        /// </summary>
        IHandle<IGroup> AddGroup(int nIndex);

        IHandle<IGroup> AddGroup(string strKey, string strName);

        /// <summary>
        /// Contact data is set one service type at a time, with each value passed as a string.
        /// </summary>
        void SetContactProperty(IHandle<IContact> oHandleContact, eServiceType ServiceType, string strValue);

        IAddressBook GetResult();
    }

    /// <summary>
    /// Application Header Builder interface
    /// </summary>
    public interface IApplicationHeaderBuilder : IUnknownBuilder
    {
        /// <summary>
        /// This takes the same thirteen arguments in the same order as
        /// IApplicationFactory.CreateHeader. GetResult then returns the header.
        /// </summary>
        void AddHeader(string strName, string strCategory, string strModel, string strDex, string strAuthor, string strCode, string strTool, eMeasureSystem MeasureSystem, string strDevice, string strFwVersion, string strFileVersion, string strLastModification, string sysLib);

        IApplicationHeader GetResult();
    }

    /// <summary>
    /// Builders are registered either by Type or by a type-name string. The composite is itself an
    /// IUnknownBuilder, so one composite can be registered inside another.
    /// </summary>
    public interface ICompositeBuilder : IUnknownBuilder
    {
        void RegisterInterface(Type oType, IUnknownBuilder oBuilder);
        void RegisterInterface(string strType, IUnknownBuilder oBuilder);
    }

    /// <summary>
    /// Condition Builder interface
    /// </summary>
    public interface IConditionsBuilder : IUnknownBuilder
    {
        /// <summary>
        /// AddIConditionContainer precedes the AddCondition calls. Each condition carries a name,
        /// an expression string and the list of keys it refers to.
        /// </summary>
        void AddIConditionContainer();

        void AddCondition(string name, string expression, System.Collections.Generic.IList<string> keys);

        IConditionContainer GetResult();
    }

    /// <summary>
    /// Device Application Builder interface<br/>
    /// This interface contains all methods necessary to implement a Device Application
    /// factory, based on the Builder design pattern.
    /// </summary>
    public interface IDeviceAppsBuilder : IUnknownBuilder
    {
        /// <summary>
        /// The handle returned here is the container that later AddDeviceItem, AddAppObject and
        /// similar calls receive. Device ID and firmware version are strings, and the N2 address is
        /// an int.
        /// </summary>
        IHandle<IContainerElement> AddDeviceApp(string strKey, string strUserName, string strDescription, string strDeviceID, string strFWVer, int nN2Adress, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation);

        /// <summary>
        /// Each item carries direction, permanence, type, value, a displayable flag, a canvas
        /// location and a presentation order.
        /// </summary>
        IHandle<IApplicationItem> AddDeviceItem(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, eDirection Direction, bool bPermanent, IType oType, IValue oValue, bool bIsDisplayble, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation, int nPresentationOrder);

        /// <summary>
        /// App objects return an element handle, not a container handle. By type alone, nothing can
        /// be added inside them.
        /// </summary>
        IHandle<IApplicationElement> AddAppObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, string strSwID, string strObjectKey, string strUserName, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation);

        /// <summary>
        /// Macro objects return a container handle, so elements inside a macro are added by passing
        /// that handle as oHandleContainer. This lets macros nest.
        /// </summary>
        IHandle<IContainerElement> AddMacroObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, string strSwID, string strObjectKey, string strUserName, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation);

        /// <summary>
        /// Gateway objects take no software ID. They are identified instead by a gateway device key
        /// and an integer object ID.
        /// </summary>
        IHandle<IApplicationElement> AddGatewayObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, string strObjectKey, string strUserName, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation, string strGwDeviceKey, int nGwObjectID);

        IHandle<IApplicationElement> AddPLCObject(IHandle<IContainerElement> oHandleContainer, int nExecOrderWeight, ePLCType PLCType, string strObjectKey, string strUserName, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation);

        /// <summary>
        /// PLC and XT/XP objects are completed after creation from a raw XmlNode, using the element
        /// handle their Add call returned.
        /// </summary>
        void UpdatePLCObject(IHandle<IApplicationElement> oHandleElement, XmlNode oXmlNode);

        void UpdateXtXpObject(IHandle<IApplicationElement> oHandleElement, XmlNode oXmlNode);

        /// <summary>
        /// Only macro inputs carry a forced type ID. Macro attributes take no presentation order,
        /// while inputs and outputs do.
        /// </summary>
        IHandle<IApplicationItem> AddMacroInput(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, string strForcedTypeID, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation, int nPresentationOrder);

        IHandle<IApplicationItem> AddMacroAttribute(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation);

        IHandle<IApplicationItem> AddMacroOutput(IHandle<IContainerElement> oHandleContainer, string strItemKey, string strItemName, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation, int nPresentationOrder);

        /// <summary>
        /// Outputs are found afterwards by element handle plus item key, and only their displayable
        /// flag changes.
        /// </summary>
        void UpdateOutput(IHandle<IApplicationElement> oHandleElement, string strItemKey, bool bIsDisplayable);

        void UpdateAttribute(IHandle<IApplicationElement> oHandleElement, string strAttribName, string strValue);

        /// <summary>
        /// Links name their endpoints by key strings rather than handles. AddAttributeLink carries
        /// no graphic path, and AddIndexBaseLink alone needs the container handle.
        /// </summary>
        void AddLink(string strSourceKey, string strTargetKey, IGraphicPath oGraphicPath);

        void AddAttributeLink(string strSourceKey, string strTargetKey);

        void AddIndexBaseLink(IHandle<IContainerElement> oHandleContainer, string strSourceKey, string strTargetKey, IGraphicPath oGraphicPath);

        /// <summary>
        /// This is a plain method called to signal that parsing has finished.
        /// </summary>
        void ParsingCompletedEventHandler();

        /// <summary>
        /// Continuation masters and slaves are paired through the same continuation key. The master
        /// also has a name and extra path points, while the slave takes only the key and a
        /// location.
        /// </summary>
        IHandle<IContinuationMaster> AddContinuationMaster(IHandle<IContainerElement> oHandleContainer, string strContName, string strContKey, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation, IGraphicPath oExtraPoints);

        IHandle<IContinuationSlave> AddContinuationSlave(IHandle<IContainerElement> oHandleContainer, string strContKey, JALBERIO.Utilities.Drawing.GraphicPoint oCanvasLocation);

        /// <summary>
        /// Links to continuations use their handles, with the other end given by key: a source key
        /// for the master and a target key with a path for the slave.
        /// </summary>
        void AddContinuationMasterLink(IHandle<IContainerElement> oHandleContainer, IHandle<IContinuationMaster> oHandleContMaster, string strSourceKey);

        void AddContinuationSlaveLink(IHandle<IContainerElement> oHandleContainer, IHandle<IContinuationSlave> oHandleContSlave, string strTargetKey, IGraphicPath oGraphicPath);

        /// <summary>
        /// Labels take their full appearance from System.Drawing types: bounds, font, alignment,
        /// three colors and a dash style for the border.
        /// </summary>
        void AddLabel(IHandle<IContainerElement> oHandleContainer, System.Drawing.Rectangle oRectBounds, string strText, Font oFont, System.Drawing.ContentAlignment eTextAlignment, Color oForeColor, Color oBackColor, Color oBorderColor, System.Drawing.Drawing2D.DashStyle eBorderStyle);

        /// <summary>
        /// Explicit CP field values are written against the handle of a root device item, one field
        /// key and one string value per call.
        /// </summary>
        void UpdateExplicitCPFieldValue( IHandle<IApplicationItem> oHandleRootDeviceItem, string strFieldKey, string strFieldValue);

        /// <summary>
        /// Results come out through three getters: device applications, continuations and graphic
        /// objects. There is no single GetResult in this builder.
        /// </summary>
        System.Collections.Generic.IEnumerable<IDeviceApplication> GetDeviceApplications();

        IContinuations GetContinuations();

        System.Collections.Generic.IList<IGraphicObject> GetGraphicObjects();
    }

    /// <summary>
    /// Device Network Structure Builder interface
    /// </summary>
    public interface IDeviceNetworkStructureBuilder : IUnknownBuilder
    {
        /// <summary>
        /// Devices form a tree through the parent handle. Here the N2 address is a byte, so only 0
        /// to 255 fit.
        /// </summary>
        IHandle<INetworkDevice> AddDevice(IHandle<INetworkDevice> oParentDevice, eNetworkDeviceType eDeviceType, string strReferenceKey, byte nN2Address);

        INetworkStructure GetResult();
    }

    /// <summary>
    /// Display Builder interface
    /// </summary>
    public interface IDisplaysBuilder : IUnknownBuilder
    {
        /// <summary>
        /// Displays are added per device application key with raw XML. The result is a dictionary
        /// keyed by string, and the device application key is the only string AddDisplay receives.
        /// </summary>
        void AddDisplay(string strDevAppKey, eFXDisplayMode DisplayMode, XmlNode oXmlNodeDisplay);

        Dictionary<string, IDisplays> GetResult();
    }

    /// <summary>
    /// Event Builder interface
    /// </summary>
    public interface IEventsBuilder : IUnknownBuilder
    {
        /// <summary>
        /// Events are grouped by device application key. GetResult returns them as string-keyed
        /// lists, which match what IDeviceApplication.LoadEvents takes.
        /// </summary>
        void AddEventList(string strDevAppKey);

        /// <summary>
        /// Priorities arrive as pairs of an int and an eServiceType. Logic events also carry
        /// send-to-UI, broadcast and acknowledge-required flags.
        /// </summary>
        IHandle<ILogicEvent> AddLogicEvent(string strDevAppKey, string strEventName, string strItemKey, IEnumerable<INameValueCouple<int, eServiceType>> oPriorityList, bool bSendUI, bool bBroadcast, bool bAckReq);

        /// <summary>
        /// System events identify a device by ID and firmware version instead of an item key, and
        /// they have no acknowledge-required flag.
        /// </summary>
        IHandle<ILogicEvent> AddSystemEvent(string strDevAppKey, string strEventName, string strDeviceID, string strDeviceFwVer, IEnumerable<INameValueCouple<int, eServiceType>> oPriorityList, bool bSendUI, bool bBroadcast);

        /// <summary>
        /// A state is set on an event by its handle. The returned state handle is what
        /// AddLogicEventStateNotification takes to add notifications for that state.
        /// </summary>
        IHandle<ILogicEventState> UpdateLogicEventState(IHandle<ILogicEvent> oHandleEvent, int nStateValue, string strDisplayName, bool bEnabled);

        void AddLogicEventStateNotification(IHandle<ILogicEventState> oHandleEventState, eServiceType ServiceType, string strMsg, string strDestinationKey);

        Dictionary<string, IList<IEvent>> GetResult();
    }

}


namespace JALBERIO.Common.Application.Compiler
{
    #region Enum & Struct
    /// <summary>
    /// Format for log file
    /// </summary>
    public enum eLogFormat
    {
        /// <summary>
        /// No logging file
        /// </summary>
        None,
        /// <summary>
        /// Text format
        /// </summary>
        Txt,
        /// <summary>
        /// Xml format
        /// </summary>
        Xml,
    }

    /// <summary>
    /// Area identifiers for extended database
    /// </summary>
    public enum eExtendedAreaId
    {
        /// <summary>
        /// The values from 0x40 to 0x4e (64 to 78) are contiguous. The appended EXT_AREA_UPA and
        /// EXT_AREA_DESKTOP continue at 79 and 80.
        /// </summary>
        ExtendedFixed = 0x0,
        ExtendedVariable = 0x1,
        LocalDisplay = 0x40,
        RemoteDisplay = 0x41,
        Events = 0x42,
        Trends = 0x43,
        Web = 0x44,
        Sms = 0x45,
        Fax = 0x46,
        E_Mail = 0x47,
        Printer = 0x48,
        SmsCommissioning = 0x49,
        Commissioning = 0x4A,
        HwResources = 0x4B,
        ExtendedN2 = 0x4C,
        BACnet = 0x4d,
        Testing = 0x4e,

        // Members the callers use under these names.
        EXT_AREA_UPA = 79,
        EXT_AREA_DESKTOP = 80,
    }

    /// <summary>
    /// Area identifiers for distribuite database
    /// </summary>
    public enum eDistributedAreaId
    {
        /// <summary>
        /// The values run 0x20 to 0x23 and 0x30 to 0x3d. The appended members continue at 62, which
        /// directly follows SmsCommissioning (0x3d, which is 61).
        /// </summary>
        Unknown = 0x0,
        Application = 0x20,
        IntegratedDisplay = 0x21,
        RemoteDisplay = 0x22,
        ExtendedN2 = 0x23,
        Event = 0x30,
        WebEvent = 0x31,
        Web = 0x32,
        Trend = 0x33,
        Resources = 0x34,
        Commissioning = 0x35,
        SmsEvent = 0x36,
        FaxEvent = 0x37,
        EmailEvent = 0x38,
        Printer = 0x39,
        Strings = 0x3A,
        ResourceReferences = 0x3b,
        BACnet = 0x3c,
        SmsCommissioning = 0x3d,

        // Members the callers use under these names.
        DEVICE_APPLICATION = 62,
        TOTALIZE_LOG_DISCOVERY = 63,
        N2_ROUTING_TABLE = 64,
        ROUTING_TABLE = 65,
        NETWORK_CONFIGURATION_TABLE = 66,
        MASTER_RESOURCE_TABLE = 67,
        DGRM_ACKNOWLEDGE_MESSAGE = 68,
        DGRM_OPERATION_MESSAGE = 69,
        DGRM_USER_MESSAGE = 70,
        REMOTE_TABLE = 71,
        GRAPHIC = 72,
        GCD_TABLE = 73,
        HARDWARE_CONFIG_TABLE = 74,
        VTS_TABLE = 75,
        PLAYEDTAPE_LOG = 76,
        STRING_TABLE = 77,
        VARIABLE_MESSAGE_TABLE = 78,
    }

    /// <summary>
    /// This is stored as a byte. Header takes 0xFF, apart from the other members, which run from 0.
    /// </summary>
    public enum eSMSTableId : byte
    {
        Header = 0xFF,
        Strings = 0x0,
        IncomingEvent = 0x1,
        OutgoingEvent = 0x2,
        InOutResources = 0x3
    }

    /// <summary>
    /// Like the SMS table IDs, this is a byte with Header at 0xFF and the other tables numbered 0
    /// to 4.
    /// </summary>
    public enum eTrendsTableId : byte
    {
        Header = 0xFF,
        VariableInfo = 0x0,
        Strings = 0x1,
        EventNotification = 0x2,
        StartStopCondition = 0x3,
        BufferFull_SamplePeriod = 0x4
    }

    /// <summary>
    /// Areas available in a database
    /// </summary>
    public enum eDBArea
    {
        /// <summary>
        /// Only some members carry the Utilities.Enum text. Members without an explicit value take
        /// the previous value plus one, so the explicit numbers here must match where the implicit
        /// runs end.
        /// </summary>
        [Utilities.Enum("Unknown")]
        Unknown = 0,
        [Utilities.Enum("Control Logic Area")]
        ControlLogic = 1,
        [Utilities.Enum("Exteded Area")]
        Extended = 2,
        [Utilities.Enum("Exteded Global Descriptors Area")]
        ExtendedGlobal = 3,
        [Utilities.Enum("Exteded Global Fixed Area")]
        ExtendedFixed = 4,
        [Utilities.Enum("Exteded Global Fixed Sub Area")]
        ExtendedFixedSubArea = 5,
        /// <summary>
        /// This run counts on from ExtendedFixedSubArea (5): _Events is 6 and _DisplayRemote is 14,
        /// which meets the explicit ExtendedVariable value of 15.
        /// </summary>
        ExtendedFixedSubArea_Events,
        ExtendedFixedSubArea_Trends,
        ExtendedFixedSubArea_Sms,
        ExtendedFixedSubArea_HwResources,
        ExtendedFixedSubArea_N2,
        ExtendedFixedSubArea_BoxFlow,
        ExtendedFixedSubArea_BacNet,
        ExtendedFixedSubArea_DisplayLocale,
        ExtendedFixedSubArea_DisplayRemote,

        [Utilities.Enum("Exteded Global Variable Area")]
        ExtendedVariable = 15,
        [Utilities.Enum("Exteded Global Variable Sub Area")]
        ExtendedVariableSubArea = 16,
        /// <summary>
        /// This run goes from 17 to 22, and DistributedHeader is explicitly 23. Inserting a member
        /// here without a value would push _DisplayRemote onto 23 as well.
        /// </summary>
        ExtendedVariableSubArea_Trends,
        ExtendedVariableSubArea_Sms,
        ExtendedVariableSubArea_HwResources,
        ExtendedVariableSubArea_BacNet,
        ExtendedVariableSubArea_DisplayLocale,
        ExtendedVariableSubArea_DisplayRemote,

        [Utilities.Enum("Distributed Header Area")]
        DistributedHeader = 23,
        /// <summary>
        /// This run goes from 24 (DistributedProtocols) to 30 (DistributedWeb), just before the
        /// explicit SpecializedDistributed value of 31.
        /// </summary>
        DistributedProtocols,
        DistributedControlLogic,
        DistributedResources,
        DistributedEvents,
        DistributedTrends,
        DistributedDisplay,
        DistributedWeb,

        [Utilities.Enum("Specialized Area of Distributed Database")]
        SpecializedDistributed = 31,
        [Utilities.Enum("Specialized Area of Standalone Database")]
        SpecializedStandalone = 32,

        // Members the callers use under these names.
        eCP_Values = 33,
        /// <summary>
        /// The appended members carry explicit values from 33 on. C# does not reject two members
        /// with the same value, so a new member needs a number checked against the whole list.
        /// </summary>
        Configuration = 34,
        FxProfile = 35,
        Enable = 36,
        Program = 37,
        none = 38,
        EXTENDED_AREA = 39,
        GLOBAL_DESCRIPTORS_AREA = 40,
        GLOBAL_FIXED_AREA = 41,
        GLOBAL_VARIABLE_AREA = 42,
        Common_Configuration_Parameters = 43,
        FlashGlobalArea = 44,
        GlobalVariableEeprom = 45,
        /// <summary>
        /// No member uses 46 to 50, so the sequence resumes here at 51.
        /// </summary>
        FlashDisplayLocalArea = 51,
        VariableDisplayLocalEeprom = 52,
        FlashDisplayRemoteArea = 53,
        VariableDisplayRemoteEeprom = 54,
        FixedEeprom = 55,
        Control = 56,
        Address = 57,
        Nvs = 58,
        CrossReference = 59,
        Resources = 60,
        AlarmsPowerUp = 61,
        Trends = 62,
        Events = 63,
        HwResources = 64,
        HwResourcesFixed = 65,
        HwResourcesVariable = 66,
        SmsArea = 67,
        SmsFixedDataArea = 68,
        SmsVariableDataArea = 69,
        WebArea = 70,
        DB_AREA_TESTING = 71,
        TrendsArea = 72,
        TrendsFixedArea = 73,
        TrendsVariableArea = 74,
        DistributedTrendsArea = 75,
        SharedArea = 76,
        AREA_OP_INFO = 77,
        AREA_DISPLAY_INFO = 78,
        AREA_OP_LINES = 79,
        AREA_DISPLAY_LINES = 80,
        AREA_DISPLAY_HEADER = 81,
        AREA_DISPLAY = 82,
        BACnet = 83,
        BACnetObjects = 84,
        BACnetSvcList = 85,
        CAL_BACnet = 86,
        BPT = 87,
        Header = 88,
        Honeywell = 89,
        /// <summary>
        /// Bacnet (90) and BACnet (83) differ only in case and are separate values, so any code
        /// matching names must keep case.
        /// </summary>
        Bacnet = 90,
        Pcuipr = 91,
        SystemControl = 92,
        BacnetDevices = 93,
        HumanInterface = 94,
        InterProtocol = 95,
        Daliipr = 96,
        Controllers = 97,
        InterNetworkModules = 98,
        HardwiredInputs = 99,
        HEADER_NO_DISTRIBUTION_AREA = 100,
        EXTENDED_FIXED_AREA = 101,
        EXTENDED_DESCRIPTORS_AREA = 102,
        EXTENDED_VARIABLE_AREA = 103,
        DCP = 104,
        Distributed = 105,
        DistributedExtended = 106,
        Applications = 107,
        Displays = 108,
        Web = 109,
        ePortData = 110,
        eRcvdDataDes = 111,
        eTxDataDes = 112,
        eSendRequestList = 113,
        MainDB = 114,
        DisplayDB = 115,
        DISTRIBUTED_CONTROLLER_AREA = 116,
        FORMATTED_DISPLAY_AREA = 117,
        HEADER_AREA = 118,
        COMMON_VARIABLE_AREA = 119,
        COMMON_FIXED_AREA = 120,
        COMMON_DESCRIPTORS_AREA = 121,
        EXPOSED_DISPLAY_AREA = 122,
        DISPLAY_AREA = 123,
        FlashN2ObjectsArea = 124,
        BarcodeArea = 125,
    }

    /// <summary>
    /// Tables available in a database
    /// </summary>
    public enum eDBTable
    {
        /// <summary>
        /// The implicit members fill 13 to 18, 20 to 30, 32 to 35 and 38 to 49 between the explicit
        /// values. Inserting one without a value shifts everything after it up to the next explicit
        /// number.
        /// </summary>
        [Utilities.Enum("Unknown")]
        Unknown = 0,
        [Utilities.Enum("Header table")]
        Header = 1,
        [Utilities.Enum("Pointers table")]
        Pointers = 2,
        [Utilities.Enum("Objects table")]
        Objects = 3,
        [Utilities.Enum("Volatile points table")]
        VolailePoints = 4,
        [Utilities.Enum("Permanent points table")]
        PermanentPoints = 5,
        [Utilities.Enum("N2 Table")]
        N2 = 6,
        N2Extended = 7,
        [Utilities.Enum("LON table")]
        LON = 8,
        [Utilities.Enum("Permanent point value table")]
        PermanentValues = 9,
        [Utilities.Enum("Descriptors table")]
        Descriptors = 10,
        [Utilities.Enum("Events table")]
        Events = 11,
        [Utilities.Enum("Trends table")]
        Trends = 12,
        /// <summary>
        /// These count on from Trends (12): Trends_Header is 13 and Trend_EventStates is 18, just
        /// before Services (19).
        /// </summary>
        Trends_Header,
        Trends_Variables,
        Trends_Strings,
        Trends_EventNotification,
        Trends_Conditions,
        Trend_EventStates,
        [Utilities.Enum("Services table")]
        Services = 19,
        /// <summary>
        /// These run from SMS_Header (20) to WebService (30), ending right below the explicit
        /// HwResources value of 31.
        /// </summary>
        SMS_Header,
        SMS_InOutResources,
        SMS_OutgoingEvent,
        SMS_IncomingEvent,
        SMS_Strings,
        SMS_Variables,
        SMS_Commissioning,
        Printer,
        Fax,
        Mail,
        WebService,
        [Utilities.Enum("HwResources table")]
        HwResources = 31,
        /// <summary>
        /// These take 32 to 35, so Display can be explicitly 36 without overlap.
        /// </summary>
        HwResources_Header,
        HwResources_CFG,
        HwResources_CFGFields,
        HwResources_CFGVariable,
        [Utilities.Enum("Display table")]
        Display = 36,
        [Utilities.Enum("BACnet table")]
        BACnet = 37,
        /// <summary>
        /// DeviceAddress is 38, and the run continues to Resources_Reference at 49. The explicit
        /// BoxFlowTest value of 50 follows directly.
        /// </summary>
        [Utilities.Enum("Device Address table")]
        DeviceAddress,
        [Utilities.Enum("Reference Translation table")]
        RefTranslation,
        [Utilities.Enum("Array-Struct table")]
        ArrayStruct,
        [Utilities.Enum("Web table")]
        Web,
        Strings,
        Extended_Header,
        Extended_Fixed,
        Extended_Variable,
        Resources_Header,
        Resources_Fixed,
        Resources_Variable,
        Resources_Reference,
        /// <summary>
        /// After Distributed_MasterApplication (51), the values jump to Distributed_Slaves at 1000.
        /// The appended members then start at 1001.
        /// </summary>
        BoxFlowTest = 50,
        Distributed_MasterApplication = 51,
        Distributed_Slaves = 1000,

        // Members the callers use under these names.
        eCPsValues = 1001,
        /// <summary>
        /// The appended values are explicit and skip 1007, 1008, 1010 to 1014, 1035, 1070 and 1080.
        /// New members can use those numbers only if nothing else relies on them being unused.
        /// </summary>
        _FXOBJ = 1002,
        _FXPROP = 1003,
        _EXOBJ = 1004,
        _PGOBJ = 1005,
        END_OF_LIST = 1006,
        SLAVE_APPLICATION_TABLE = 1009,
        MC_SLAVES_DISPLAYS_TABLE = 1015,
        N2_TABLE_EXTENDED = 1016,
        MODULATING_CONTROL_APPLICATION = 1017,
        RESOURCE_TABLE = 1018,
        Current = 1019,
        FlashN2ObjectsTable = 1020,
        FlashFixedEeprom = 1021,
        FlashDescriptorsTable = 1022,
        AreaDescription = 1023,
        HeaderAreaDescriptorsTable = 1024,
        Resources = 1025,
        N2TextModules = 1026,
        NvsEvents = 1027,
        NvsStrings = 1028,
        N2MapTableExtra = 1029,
        HwRessReferences = 1030,
        SmsNotifications = 1031,
        FaxNotifications = 1032,
        MailNotifications = 1033,
        PrinterNotifications = 1034,
        E_DB_LONIDTABLE = 1036,
        E_DB_ITEMS = 1037,
        E_DB_REFERENCESTABLE = 1038,
        E_DB_OBJECTSTABLE = 1039,
        E_DB_CPVALUESTABLE = 1040,
        MacroBlocksTable = 1041,
        EventHeader = 1042,
        EventDescriptors = 1043,
        EventConditions = 1044,
        HwResourcesDataTable = 1045,
        HwResourcesHeaderTable = 1046,
        HwResourcesConfigFieldsTable = 1047,
        HwResourcesConfigTable = 1048,
        SmsVariableInfoTable = 1049,
        SectionIndexTable = 1050,
        SectionDescriptorTable = 1051,
        SmsInOutResourceTable = 1052,
        SmsOutgoingEventTable = 1053,
        SmsIncomingEventTable = 1054,
        SmsStringTable = 1055,
        ActionsTable = 1056,
        RemoteAccessActionTable = 1057,
        SmsEventActionsTable = 1058,
        EMailActionTable = 1059,
        PrintActionTable = 1060,
        DB_AREA_TESTING_BOX_FLOW_TEST = 1061,
        TrendsVariableValues = 1062,
        Defaulttable = 1063,
        TrendsDescriptorTable = 1064,
        TrendVariableInfo = 1065,
        DistributedResourceHeader = 1066,
        DistributedResourceFixedSizeAreas = 1067,
        DistributedResourceVariableAreas = 1068,
        ResourcesReferences = 1069,
        ArrayStructMap = 1071,
        CPValues = 1072,
        TABLE_DEVICEADDR = 1073,
        SharedStringsTable = 1074,
        TrendsDescriptorsOffset = 1075,
        TrendStartStopConditions = 1076,
        _N2_Extended_Table = 1077,
        TABLE_SEGMENT_PROCESS = 1078,
        BACnetObjs = 1079,
        TABLE_CROSSREFERENCE = 1081,
        GlobalObject = 1082,
        Struct = 1083,
        NV = 1084,
        CP = 1085,
        ExtendedN2 = 1086,
        HeaderDatabase = 1087,
        CHK = 1088,
        DatabasePointers = 1089,
        DBImageTableContent = 1090,
        Constants = 1091,
        Triggers = 1092,
        Logic = 1093,
        Networks = 1094,
        Equipments = 1095,
        DBTableEditor = 1096,
        Models = 1097,
        Applications = 1098,
        Controllers = 1099,
        SystemVariablesTable = 1100,
        EquipmentConnection = 1101,
        ModelConnection = 1102,
        ModelPointConnection = 1103,
        EventExpression = 1104,
        BacnetDevicesEditor = 1105,
        HmiPollDefinitionEditor = 1106,
        HmiAlarmsAndUsers = 1107,
        HmiDescriptionLabelsEditor = 1108,
        HmiDeviceDescriptor = 1109,
        FunctionsMnemotics = 1110,
        PointTypes = 1111,
        PointTypesExt = 1112,
        DBImageTableEditor = 1113,
        Opcodes = 1114,
        InterNetworkModulesEditor = 1115,
        ORIGINAL_SUBSTITUTION_TABLE = 1116,
        SUBSTITUE_A_TABLE = 1117,
        SUBSTITUE_O_TABLE = 1118,
        DCP_HEADER = 1119,
        DCP_DESCRIPTORS = 1120,
        DCP_TRANSLATION_TABLE = 1121,
        DCP_ARRAY_STRUCT_TABLE = 1122,
        DISTRIB_TOTALIZE_LOG = 1123,
        DISTRIB_N2_ROUTING_TABLE = 1124,
        DISTRIB_ROUTING_TABLE = 1125,
        DISTRIB_NETWORK_CONFIG_TABLE = 1126,
        DISTRIB_MASTER_RESOURCE_TABLE = 1127,
        DCP_DISPLAY = 1128,
        DISTRIB_USER_MESSAGE = 1129,
        DISTRIB_REMOTE_TABLE = 1130,
        DISTRIB_GRAPHIC = 1131,
        DISTRIB_GCD_TABLE = 1132,
        DISTRIB_HARD_CONFIG_TABLE = 1133,
        DISTRIB_VTS_TABLE = 1134,
        DISTRIB_PLAYEDTAPE_LOG = 1135,
        DISTRIB_STRING_TABLE = 1136,
        DISTRIB_VARIABLE_MESSAGE_TABLE = 1137,
        DCP_POINTERS = 1138,
        DCP_OBJECTS = 1139,
        DCP_VOLATILE_POINTS = 1140,
        DCP_PERMANENT_POINTERS = 1141,
        DCP_LON_TABLE = 1142,
        DCP_PERMANENT_VALUE = 1143,
        DF_EXTENDED = 1144,
        DCP_N2_TABLE = 1145,
        HEADER_IDENTIFIER_TABLE = 1146,
        NONE = 1147,
        Descriptor = 1148,
        MCApplication = 1149,
        ResourceHeader = 1150,
        ResourceStrings = 1151,
        ResourceImages = 1152,
        ResourceFonts = 1153,
        Alarms = 1154,
        EventMessages = 1155,
        EventsExtended = 1156,
        TrendsChannels = 1157,
        TrendsIndex = 1158,
        TrendsBuffer = 1159,
        TrendsData = 1160,
        DisplaySchneider = 1161,
        Droppable = 1162,
        CHECKSUM_TABLE = 1163,
        CUSTOMER_TABLE = 1164,
        DISTRIBUTED_NV_DEFINITION_TABLE = 1165,
        DISTRIBUTED_OBJECTS_TABLE = 1166,
        DISTRIBUTED_CONTROLLER_TABLE = 1167,
        COMMON_VARIABLE_TABLE = 1168,
        COMMON_DESCRIPTORS_TABLE = 1169,
        DISTRIBUTED_MC_ARRANGER_TABLE = 1170,
        DISTRIBUTED_SC_ARRANGER_TABLE = 1171,
        FORMATTED_DISPLAY_TABLE = 1172,
        DISPLAY_ARRANGER_TABLE = 1173,
        DISPLAY_COMBOBOX_TABLE = 1174,
        DISPLAY_WIDGET_TABLE = 1175,
        DISPLAY_FIXED_TABLE = 1176,
        CP_POINTERS_TABLE = 1177,
        LINECP_POINTERS_TABLE = 1178,
        DISPLAY_WIDGET_STRING_TABLE = 1179,
        CP_LOOKUPTABLE_DEF_TABLE = 1180,
        CP_DEFAULT_VALUES_TABLE = 1181,
        CP_LOOKUP_VALUES_TABLE = 1182,
        CP_STRING_LOOKUP_VALUES_TABLE = 1183,
        AREA_DATA_TABLE = 1184,
        HVAC_POINTERS_TABLE = 1185,
        EXPOSED_DISPLAY_ARRANGER = 1186,
    }

    /// <summary>
    /// No values are given, so None is 0 and the default. Compile is 3.
    /// </summary>
    public enum eCompileMode
    {
        None,
        MakePublic,
        Demo,
        Compile
    }

    /// <summary>
    /// Invalid is 0, so an unassigned field or default(eBoxFlowTestMode) reads as Invalid.
    /// </summary>
    public enum eBoxFlowTestMode
    {
        Invalid,
        Flow1SharedSource,
        Flow2SharedSource,
        ExhaustFlowSharedSource,
    }

    /// <summary>
    /// XmlNode is 0 and FwDatabase is 1 implicitly, with DB fixed at 2. This selects what
    /// IApplicationCompiler.GetResult(eResultFormat) returns as object.
    /// </summary>
    public enum eResultFormat : int
    {
        XmlNode,
        FwDatabase,

        // Members the callers use under these names.
        DB = 2,
    }
    #endregion Enum & Struct

    /// <summary>
    /// Define an object in charge to compile an application object
    /// </summary>
    public interface IAppObjectCompiler
    {
        /// <summary>
        /// Convert an application object in its hexadecimal values (ext db)
        /// </summary>
        /// <params name="obj">Application object</params>
        /// <returns>The hexadecimal value</returns>
        string GetHexStream(IAppObject obj);
    }

    /// <summary>
    /// Defines the operation required for convert an application in an xml document
    /// </summary>
    public interface IApplicationCompiler : ILogSource
    {
        /// <summary>
        /// Compile the source application
        /// </summary>
        void Compile();

        /// <summary>
        /// Get the object tree of the compilation
        /// </summary>
        /// <params name="FileFormat">File format</params>
        /// <returns>The object tree</returns>
        System.Xml.XmlNode GetResult(eFileFormat FileFormat);

        /// <summary>
        /// Get the object of the compilation
        /// </summary>
        /// <params name="resultFormat">Result format</params>
        /// <returns>The object Result</returns>
        object GetResult(eResultFormat resultFormat);

        /// <summary>
        /// Force application ID
        /// </summary>
        /// <params name="appID">application ID</params>
        void ForceApplicationID(string appID);

        /// <summary>
        /// Force customer ID
        /// </summary>
        /// <params name="customerID">customer ID</params>
        void ForceCustomerID(string customerID);
    }

    /// <summary>
    /// Compilers are created either for an application alone, which already exposes its own
    /// CDBFormat, or with an explicit eCDBApplicationFormat. Partial compilers, key dictionaries
    /// and per-object compilers have separate creators.
    /// </summary>
    [JALBERIO.Utilities.Attributes.Factory]
    /// <summary>
    /// Define methods for create hexadecimal compile value of object
    /// </summary>
    public interface ICompilerFactory
    {
        /// <summary>
        /// This overload takes no format argument; the only format in reach is the application's
        /// own CDBFormat property.
        /// </summary>
        IApplicationCompiler CreateCompiler(IApplication oApplication);
        IApplicationCompiler CreateCompiler(eCDBApplicationFormat format, IApplication oApplication);
        IApplicationCompiler CreatePartialCompiler( IApplication oApplication);
        /// <summary>
        /// The dictionary is built per application, and the boolean says whether it is for a slave.
        /// Its counters report inserted structs and arrays as short values.
        /// </summary>
        ICompilingDictionary CreateCompilingDictionary(IApplication oApplication, bool bIsSlave);
        /// <summary>
        /// Per-object compilers are created for one IAppObject at a time; each yields a hex string
        /// through GetHexStream.
        /// </summary>
        IAppObjectCompiler CreateAppObjectCompiler(IAppObject oAppObj);
    }

    /// <summary>
    /// Defines key translator
    /// </summary>
    public interface ICompilingDictionary
    {
        /// <summary>
        /// Get Reference key 
        /// </summary>
        /// <params name="Key">Key</params>
        /// <returns>Reference key</returns>
        string GetDeviceLevelReference(string Key);

        /// <summary>
        /// Get application reference key 
        /// </summary>
        /// <params name="Key">Key</params>
        /// <returns>Application Reference key</returns>
        string GetApplicationReference(string Key);

        /// <summary>
        /// Get the number of inserted struct
        /// </summary>
        short StructCounter { get; }

        /// <summary>
        /// Get the number of inserted arrays
        /// </summary>
        short ArrayCounter { get; }
    }

    /// <summary>
    /// Defines how to manage a compiled database
    /// </summary>
    public interface IFwDatabase
    {
        /// <summary>
        /// Get the format of the application loaded
        /// </summary>
        eCDBApplicationFormat DBFormat { get; }

        /// <summary>
        /// Get an area from the database
        /// </summary>
        /// <params name="areaType">Area Type</params>
        /// <returns>The area</returns>
        IDBArea GetArea(eDBArea areaType);

        /// <summary>
        /// Insert an area in the firmware database
        /// </summary>
        /// <params name="area">Area type</params>
        void SetArea(IDBArea area);

        /// <summary>
        /// Insert a table in the firmware database
        /// </summary>
        /// <params name="table">Table</params>
        void SetTable(IDBTable table);

        /// <summary>
        /// Get export
        /// </summary>
        /// <returns>Return an exported string</returns>
        string GetExport();

        /// <summary>
        /// Get display export
        /// </summary>
        /// <returns>Return an exported string</returns>
        string GetDisplayExport();
    }

    /// <summary>
    /// Defines an area inside database
    /// </summary>
    public interface IDBArea
    {
        /// <summary>
        /// Get the type of this area
        /// </summary>
        eDBArea AreaType { get; }

        /// <summary>
        /// Insert a table in the internal structure of the database
        /// </summary>
        /// <params name="table">Table to insert</params>
        void SetTable(IDBTable table);

        /// <summary>
        /// Get a table defined by tableKey in the internal structure of the database
        /// </summary>
        /// <params name="tableKey">Table key</params>
        /// <returns>Table</returns>
        IDBTable GetTable(ITableKey tableKey);

        /// <summary>
        /// Get a table defined by tableType in the internal structure of the database
        /// </summary>
        /// <params name="tableType">Table type</params>
        /// <returns>Table</returns>
        IDBTable GetTable(eDBTable tableType);

        /// <summary>
        /// Get a sub area from an area
        /// </summary>
        /// <params name="areaType">Sub area type</params>
        /// <returns>Sub area</returns>
        IDBArea GetArea(eDBArea areaType);

        /// <summary>
        /// Get a bytes array that represent the area
        /// </summary>
        /// <returns>Bytes</returns>
        byte[] GetBytes();

        /// <summary>
        /// Get an hexadecimal string that represent the area
        /// </summary>
        /// <returns>Hex string</returns>
        string GetHexValue();

        /// <summary>
        /// Get area size in bytes
        /// </summary>
        /// <returns>Area size in bytes</returns>
        int GetSize();
    }

    /// <summary>
    /// Interface key for table
    /// </summary>
    public interface ITableKey : IComparable
    {
        /// <summary>
        /// Get type of database table
        /// </summary>
        eDBTable Type { get; }

        /// <summary>
        /// Get object defined in the table in that case, object sub-index the main defined by the "Type" property
        /// </summary>
        Object subIndex { get; }
    }

    /// <summary>
    /// Defines the standard table interface
    /// </summary>
    public interface IDBTable
    {
        /// <summary>
        /// Get the type of table
        /// </summary>
        ITableKey TableType { get; }

        /// <summary>
        /// Get the size in bytes of the table
        /// </summary>
        int Size { get; }

        /// <summary>
        /// Get an array of bytes that represent this area
        /// </summary>
        /// <returns>List of bytes fot this table</returns>
        byte[] GetBytes();

        /// <summary>
        /// Get a string that represent the bytes of the table
        /// </summary>
        /// <returns>Hex string from the table</returns>
        string GetHexValue();
    }

    /// <summary>
    /// Produce the list of inserted device
    /// </summary>
    public interface ILogSource
    {
        /// <summary>
        /// Get the loging device description
        /// </summary>
        /// <params name="format">Format of the source to get</params>
        /// <returns>Log result</returns>
        System.IO.Stream GetLoggingInfo(eLogFormat format);
    }

    /// <summary>
    /// Producer for testing area table constants
    /// </summary>
    public static class TestingAreaConstants
    {
        /// <summary>
        /// These are const, so their values are copied into the calling code when it is compiled.
        /// Changing one requires rebuilding every assembly that uses it.
        /// </summary>
        public const int VERSION_NUMBER_DIM = 1;
        public const int UNUSED_DIM = 1;
        public const int TOT_NUM_TESTING_ITMS_DIM = 1;
        public const int TOT_NUM_TESTING_OBJS_DIM = 1;
        /// <summary>
        /// The table header is the sum of four parts of 1 each: 1 + 1 + 1 + 1 = 4.
        /// </summary>
        public const int TESTING_TABLE_HEADER_DIM =
            VERSION_NUMBER_DIM +
            UNUSED_DIM +
            TOT_NUM_TESTING_ITMS_DIM +
            TOT_NUM_TESTING_OBJS_DIM;

        public const int OBJ_ID_DIM = 2;
        public const int NUM_TESTING_ITMS_OF_OBJ_DIM = 2;
        public const int OBJ_DESC_DIM = 16;
        /// <summary>
        /// The object header adds the ID, item count and description: 2 + 2 + 16 = 20.
        /// </summary>
        public const int OBJ_HEADER_DIM =
            OBJ_ID_DIM +
            NUM_TESTING_ITMS_OF_OBJ_DIM +
            OBJ_DESC_DIM;

        public const int FLAGS_DIM = 1;
        public const int SIZE_DIM = 1;
        public const int REFERENCE_DIM = 2;
        public const int FACTOR_DIM = 1;
        public const int FREE_DIM = 1;
        public const int SNVT_TYPE_DIM = 2;
        public const int ITEM_DESC_DIM = 16;
        /// <summary>
        /// Each item structure totals 1 + 1 + 2 + 1 + 1 + 2 + 16 = 24, with the 16-unit description
        /// as its largest part.
        /// </summary>
        public const int ITEM_STRUCTURE_DIM =
            FLAGS_DIM +
            SIZE_DIM +
            REFERENCE_DIM +
            FACTOR_DIM +
            FREE_DIM +
            SNVT_TYPE_DIM +
            ITEM_DESC_DIM;
    }
}
