/*
 * Declares COM import wrappers for a device object, a device collection, an extension object and
 * an extension collection. Each class is marked ComImport with a CLSID, so constructing one with
 * new asks COM to create the matching object. Every member is an extern InternalCall method, which
 * the runtime forwards to that COM object instead of running managed code. Callers reach members
 * through the interfaces each class implements, because ClassInterfaceType.None gives the classes
 * no class interface of their own. The collections hand out single objects as BelraVexDevice or
 * BelraVexExtension interface pointers. Mixed-type values cross as VARIANTs and text as BSTRs, as
 * the MarshalAs attributes set.
 */
namespace WelviLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    /// <summary>
    /// Wrapper for one device: field and property access, install and download actions, node mode
    /// and state control, and the DS value members. The Guid is the CLSID used when the class is
    /// created directly.
    /// </summary>
    [ComImport()]
    [Guid("C3A11FB4-513C-4D64-A99D-3A6A05611D1E")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexDeviceClass : _BelraVexDevice, BelraVexDevice
    {
        /// <summary>
        /// Takes the same Index as get_fieldValue and set_fieldValue but has its own DispId and no
        /// setter in this class, so it acts as a read-only indexed property that reports the
        /// VBA.VbVarType for that field.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027146)]
        [SpecialName]
        public virtual extern VBA.VbVarType get_fieldType([In] int Index);
        
        /// <summary>
        /// MarshalAs Struct turns the returned object into a VARIANT. This getter shares DispId
        /// 1745027145 with set_fieldValue below, so COM sees the two as one read/write property
        /// indexed by Index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027145)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In] int Index);
        
        /// <summary>
        /// p1 is the value being assigned. Because it is marshaled as a VARIANT, the field's type
        /// is not checked on the managed side; the COM object decides whether to accept it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027145)]
        [SpecialName]
        public virtual extern void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Unlike fieldValue, the key here is itself a VARIANT rather than an int, so the kinds of
        /// key accepted are decided by the COM object. It pairs with set_directDBfield through
        /// DispId 1745027144.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027144)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027144)]
        [SpecialName]
        public virtual extern void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Same keyed VARIANT pattern as directDBfield, under DispId 1745027143 shared with
        /// set_propertyValue.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027143)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027143)]
        [SpecialName]
        public virtual extern void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Takes no arguments and acts on this device itself. BelraVexDevicesClass.Remove instead
        /// takes an element to pick which device to remove.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809429)]
        public virtual extern void Remove();
        
        /// <summary>
        /// options is a plain int passed through unchanged. No flag enum for it is declared here,
        /// so its valid bits are set by the COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809430)]
        public virtual extern void Install([In] eBelraVexDownloadCP typeDownload, [In] int options);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809431)]
        public virtual extern void MacroInstall([In] eBelraVexMacroInstall modeInstall, [In] eBelraVexDownloadCP typeDownload, [In] int options);
        
        /// <summary>
        /// programId and programFile are marshaled as BSTRs. The remaining arguments match Install,
        /// plus the two strings that name the program.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809432)]
        public virtual extern void MacroDownload([In] [MarshalAs(UnmanagedType.BStr)] string programId, [In] [MarshalAs(UnmanagedType.BStr)] string programFile, [In] eBelraVexDownloadCP typeDownload, [In] int options);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809433)]
        public virtual extern void Uninstall();
        
        /// <summary>
        /// DownloadProgram and AsyncDownloadProgram have identical signatures and differ only by
        /// DispId. The DispId alone decides which COM method runs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809434)]
        public virtual extern void DownloadProgram([In] bool refuseDifferentPID);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809435)]
        public virtual extern void AsyncDownloadProgram([In] bool refuseDifferentPID);
        
        /// <summary>
        /// The channel is passed as a COM interface pointer, not a VARIANT, so the argument must
        /// implement BelraVexChannel. ChangeSubnet and ChangeFolder below follow the same pattern.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809436)]
        public virtual extern void ChangeChannel([In] [MarshalAs(UnmanagedType.Interface)] BelraVexChannel channel);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809437)]
        public virtual extern void ChangeSubnet([In] [MarshalAs(UnmanagedType.Interface)] BelraVexSubnet subnet);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809438)]
        public virtual extern void ChangeFolder([In] [MarshalAs(UnmanagedType.Interface)] BelraVexFolder folder);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809439)]
        public virtual extern void Wink();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809440)]
        public virtual extern void Test();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809441)]
        public virtual extern void SetNodeMode([In] eBelraVexDeviceMode mode);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809442)]
        public virtual extern void SetNodeState([In] eBelraVexDeviceSetState state);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809443)]
        public virtual extern void Reset();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809444)]
        public virtual extern void ClearStatistics();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809445)]
        public virtual extern void DownloadConfigurations([In] eBelraVexDownloadCP typeDownload);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809446)]
        public virtual extern void uploadConfigurations([In] eBelraVexUploadCP typeUpload);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809447)]
        public virtual extern void ClearConfigurations([In] eBelraVexClearCP typeClear);
        
        /// <summary>
        /// vrProps is passed by value as a VARIANT, so any changes made on the COM side are not
        /// returned. DSLaunchAuto, by contrast, takes its VARIANT by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809448)]
        public virtual extern void DSMark([In] [MarshalAs(UnmanagedType.Struct)] object vrProps);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809449)]
        public virtual extern void DSUnmark();
        
        /// <summary>
        /// Returns the selected DS property as a VARIANT. The eBelraVexDSprop argument chooses
        /// which one.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_DSprop([In] eBelraVexDSprop prop);
        
        /// <summary>
        /// The getter and setter share DispId 1745027073, which makes them one property indexed by
        /// eBelraVexDSprop.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [SpecialName]
        public virtual extern void set_DSprop([In] eBelraVexDSprop prop, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Both value and quality are [In][Out] ref parameters. The caller's current contents are
        /// sent to COM, and whatever the COM side writes back replaces them. Because C# requires
        /// ref arguments to be assigned, the caller must initialize both before the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809450)]
        public virtual extern void GetDSvalue([In] eBelraVexDSValueMode mode, [In] [Out()] [MarshalAs(UnmanagedType.Struct)] ref object value, [In] [Out()] ref eBelraVexQuality quality);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809451)]
        public virtual extern void SetDSvalue([In] [MarshalAs(UnmanagedType.Struct)] object value);
        
        /// <summary>
        /// vrProps is in/out. The caller's VARIANT is sent to COM and may come back replaced.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809452)]
        public virtual extern void DSLaunchAuto([In] [Out()] [MarshalAs(UnmanagedType.Struct)] ref object vrProps);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809453)]
        public virtual extern void SetAsCommissioned();
        
        /// <summary>
        /// maskVerify is an int mask that selects which checks to run. The result comes back as an
        /// eBelraVexVerifyInterfaceResult.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809454)]
        public virtual extern eBelraVexVerifyInterfaceResult VerifyNetworkInterface([In] int maskVerify);
    }
    
    /// <summary>
    /// Collection of devices, created through its own CLSID. It hands out BelraVexDevice interface
    /// pointers, and single devices can be added or removed by element, by id, from a template,
    /// from discovery or from the network.
    /// </summary>
    [ComImport()]
    [Guid("DFC14425-B29B-44CC-BAAE-755F06D8AA61")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexDevicesClass : _BelraVexDevices, BelraVexDevices
    {
        /// <summary>
        /// Takes only an int id and returns nothing, unlike the Add methods that return the new
        /// device.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809364)]
        public virtual extern void AddObject([In] int id);
        
        /// <summary>
        /// DispId 0 is DISPID_VALUE, which makes get_item the default member, so late-bound callers
        /// can index the collection directly. TypeLibFunc 512 is TypeLibFuncFlags.FUiDefault.
        /// element is a VARIANT, so the kind of key it accepts is left to the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0)]
        [TypeLibFunc((short)(512))]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexDevice get_item([In] [MarshalAs(UnmanagedType.Struct)] object element);
        
        /// <summary>
        /// Looks up a device by its int id. This is the same key that AddObject and RemoveById
        /// take.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027074)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexDevice get_itemById([In] int id);
        
        /// <summary>
        /// nid is marshaled as a BSTR and serves as the lookup key. AddToDiscovered and
        /// AddFromNetwork also take a neuronId string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexDevice get_itemByNeuronId([In] [MarshalAs(UnmanagedType.BStr)] string nid);
        
        /// <summary>
        /// Name, number and rankFirst are passed straight through. The device the COM object
        /// creates comes back as an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809365)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexDevice AddFromTemplate([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] int number, [In] int rankFirst);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809366)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexDevice AddToDiscovered([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] [MarshalAs(UnmanagedType.BStr)] string neuronId);
        
        /// <summary>
        /// isNewTemplate is [In][Out] by ref, so the COM side can report back through it. The
        /// caller's initial value is also sent in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809367)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexDevice AddFromNetwork([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] [MarshalAs(UnmanagedType.BStr)] string neuronId, [In] [Out()] ref bool isNewTemplate);
        
        /// <summary>
        /// Removes by a VARIANT element, mirroring get_item. RemoveById removes by the int id
        /// instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809368)]
        public virtual extern void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809369)]
        public virtual extern void RemoveById([In] int id);
        
        /// <summary>
        /// Takes no arguments and acts on the whole collection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809370)]
        public virtual extern void RemoveAll();
    }
    
    /// <summary>
    /// Wrapper for a single extension. Its field and property accessors mirror BelraVexDeviceClass but
    /// use a different DispId range, so DispIds must not be copied between the two classes.
    /// </summary>
    [ComImport()]
    [Guid("944EB218-F61A-4D15-9386-7BF95FEC188B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexExtensionClass : _BelraVexExtension, BelraVexExtension
    {
        /// <summary>
        /// Same read-only indexed field-type property as on the device, at DispId 1745027082.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027082)]
        [SpecialName]
        public virtual extern VBA.VbVarType get_fieldType([In] int Index);
        
        /// <summary>
        /// fieldValue getter and set_fieldValue below share DispId 1745027081, forming one indexed
        /// read/write VARIANT property.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027081)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In] int Index);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027081)]
        [SpecialName]
        public virtual extern void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// directDBfield getter and setter share DispId 1745027080 and take a VARIANT key, as on
        /// the device.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027080)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027080)]
        [SpecialName]
        public virtual extern void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// propertyValue getter and setter share DispId 1745027079.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027079)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027079)]
        [SpecialName]
        public virtual extern void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// This DispId is the same number as BelraVexDevicesClass.AddFromTemplate. DispIds are scoped
        /// to each interface, so the two do not clash.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809365)]
        public virtual extern void Remove();
    }
    
    /// <summary>
    /// Collection of extensions, with its own CLSID. It has no DispId 0 getter, so it offers no
    /// default member, and lookup is only by int id through get_itemById.
    /// </summary>
    [ComImport()]
    [Guid("85AD7BF2-B596-4E2F-B16F-4E2D3AD7639E")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexExtensionsClass : _BelraVexExtensions, BelraVexExtensions
    {
        /// <summary>
        /// Adds an existing object by int id and returns nothing. Add below instead creates an
        /// extension from a name and returns it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809356)]
        public virtual extern void AddObject([In] int id);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexExtension get_itemById([In] int id);
        
        /// <summary>
        /// Name is marshaled as a BSTR, and the new extension comes back as a BelraVexExtension
        /// interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809357)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexExtension Add([In] [MarshalAs(UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// element is a VARIANT, so the kind of key accepted is decided by the COM object.
        /// RemoveById removes by int id instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809358)]
        public virtual extern void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        public virtual extern void RemoveById([In] int id);
        
        /// <summary>
        /// Takes no arguments and acts on every extension in the collection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809360)]
        public virtual extern void RemoveAll();
    }
}
