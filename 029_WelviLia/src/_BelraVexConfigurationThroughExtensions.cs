/*
 * Declares managed views of COM interfaces, so .NET code can call a COM component's configuration,
 * device and extension objects and the collections that hold them. Each interface carries
 * ComImport and the Guid the COM side registers, and every method is InternalCall, so the runtime
 * forwards each call to the COM object and none has a managed body. The three item interfaces
 * share one accessor pattern: get_ and set_ pairs on a shared DispId form a single indexed
 * property whose values travel as VARIANTs. The collection interfaces add entries by integer id
 * and return item objects as interface pointers.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// With no InterfaceType attribute, a ComImport interface is treated as dual, so members must
    /// stay in the COM vtable order; reordering, inserting or removing a member here would make
    /// calls land on the wrong slot.
    /// </summary>
    [ComImport, TypeLibType(((short)4304)), Guid("3314383D-D49C-45C8-A093-20B27657A607")]
    public interface _BelraVexConfiguration
    {
        /// <summary>
        /// Returns a VBA.VbVarType variant-type code for the entry at Index.
        /// </summary>
        [DispId(0x68030027), MethodImpl(MethodImplOptions.InternalCall)]
        VBA.VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// This getter and set_fieldValue below share DispId 0x68030026, which makes them the get
        /// and put halves of one indexed property; MarshalAs Struct sends the object as a VARIANT.
        /// </summary>
        [DispId(0x68030026), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        /// <summary>
        /// As in the COM property-put convention, the new value p1 comes after the index argument.
        /// </summary>
        [DispId(0x68030026), MethodImpl(MethodImplOptions.InternalCall)]
        void set_fieldValue([In] int Index, [MarshalAs(UnmanagedType.Struct), In] object p1);
        /// <summary>
        /// Unlike fieldValue, the key here is itself a VARIANT, so this signature does not limit it
        /// to an int.
        /// </summary>
        [DispId(0x68030025), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([MarshalAs(UnmanagedType.Struct), In] object field);
        [DispId(0x68030025), MethodImpl(MethodImplOptions.InternalCall)]
        void set_directDBfield([MarshalAs(UnmanagedType.Struct), In] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
        /// <summary>
        /// Same get/put pairing as above, on its own DispId 0x68030024, again with a VARIANT key
        /// and a VARIANT value.
        /// </summary>
        [DispId(0x68030024), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([MarshalAs(UnmanagedType.Struct), In] object field);
        [DispId(0x68030024), MethodImpl(MethodImplOptions.InternalCall)]
        void set_propertyValue([MarshalAs(UnmanagedType.Struct), In] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
    }

    /// <summary>
    /// Collection interface whose lookup hands back BelraVexConfiguration objects.
    /// </summary>
    [ComImport, TypeLibType(((short)4304)), Guid("7476ECDC-1EDC-4E8D-BD0D-4EE91CDD719E")]
    public interface _BelraVexConfigurations
    {
        /// <summary>
        /// Takes only an integer id and returns nothing.
        /// </summary>
        [DispId(0x6003000D), MethodImpl(MethodImplOptions.InternalCall)]
        void AddObject([In] int id);
        /// <summary>
        /// Has a get_ prefix but no matching set_, so it is a read-only indexed property; the
        /// result is marshaled as a COM interface pointer.
        /// </summary>
        [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexConfiguration get_itemById([In] int id);
    }

    /// <summary>
    /// Repeats the field, directDBfield and propertyValue accessors with their own DispIds, which
    /// only need to be unique within one interface, then adds the device operations.
    /// </summary>
    [ComImport, TypeLibType(((short)4304)), Guid("FB0E8C1E-FFDF-4B5E-8BAE-F30F8223BA3A")]
    public interface _BelraVexDevice
    {
        [DispId(0x6803004A), MethodImpl(MethodImplOptions.InternalCall)]
        VBA.VbVarType get_fieldType([In] int Index);
        [DispId(0x68030049), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        [DispId(0x68030049), MethodImpl(MethodImplOptions.InternalCall)]
        void set_fieldValue([In] int Index, [MarshalAs(UnmanagedType.Struct), In] object p1);
        [DispId(0x68030048), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([MarshalAs(UnmanagedType.Struct), In] object field);
        [DispId(0x68030048), MethodImpl(MethodImplOptions.InternalCall)]
        void set_directDBfield([MarshalAs(UnmanagedType.Struct), In] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
        [DispId(0x68030047), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([MarshalAs(UnmanagedType.Struct), In] object field);
        [DispId(0x68030047), MethodImpl(MethodImplOptions.InternalCall)]
        void set_propertyValue([MarshalAs(UnmanagedType.Struct), In] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
        /// <summary>
        /// This and the following parameterless operations, such as Uninstall, Wink, Test, Reset
        /// and DSUnmark, pass no data across the boundary, so any outcome reaches the caller only
        /// through object state or a COM error.
        /// </summary>
        [DispId(0x60030055), MethodImpl(MethodImplOptions.InternalCall)]
        void Remove();
        /// <summary>
        /// Both enum arguments cross as their integer values, and options is passed as a plain int.
        /// </summary>
        [DispId(0x60030056), MethodImpl(MethodImplOptions.InternalCall)]
        void Install([In] eBelraVexDownloadCP typeDownload, [In] int options);
        [DispId(0x60030057), MethodImpl(MethodImplOptions.InternalCall)]
        void MacroInstall([In] eBelraVexMacroInstall modeInstall, [In] eBelraVexDownloadCP typeDownload, [In] int options);
        /// <summary>
        /// programId and programFile are marshaled as BSTRs.
        /// </summary>
        [DispId(0x60030058), MethodImpl(MethodImplOptions.InternalCall)]
        void MacroDownload([MarshalAs(UnmanagedType.BStr), In] string programId, [MarshalAs(UnmanagedType.BStr), In] string programFile, [In] eBelraVexDownloadCP typeDownload, [In] int options);
        [DispId(0x60030059), MethodImpl(MethodImplOptions.InternalCall)]
        void Uninstall();
        /// <summary>
        /// DownloadProgram and AsyncDownloadProgram below have the same single bool parameter and
        /// differ only in DispId.
        /// </summary>
        [DispId(0x6003005A), MethodImpl(MethodImplOptions.InternalCall)]
        void DownloadProgram([In] bool refuseDifferentPID);
        [DispId(0x6003005B), MethodImpl(MethodImplOptions.InternalCall)]
        void AsyncDownloadProgram([In] bool refuseDifferentPID);
        /// <summary>
        /// ChangeChannel, ChangeSubnet and ChangeFolder each take the target object as a COM
        /// interface pointer.
        /// </summary>
        [DispId(0x6003005C), MethodImpl(MethodImplOptions.InternalCall)]
        void ChangeChannel([MarshalAs(UnmanagedType.Interface), In] BelraVexChannel channel);
        [DispId(0x6003005D), MethodImpl(MethodImplOptions.InternalCall)]
        void ChangeSubnet([MarshalAs(UnmanagedType.Interface), In] BelraVexSubnet subnet);
        [DispId(0x6003005E), MethodImpl(MethodImplOptions.InternalCall)]
        void ChangeFolder([MarshalAs(UnmanagedType.Interface), In] BelraVexFolder folder);
        [DispId(0x6003005F), MethodImpl(MethodImplOptions.InternalCall)]
        void Wink();
        [DispId(0x60030060), MethodImpl(MethodImplOptions.InternalCall)]
        void Test();
        [DispId(0x60030061), MethodImpl(MethodImplOptions.InternalCall)]
        void SetNodeMode([In] eBelraVexDeviceMode mode);
        [DispId(0x60030062), MethodImpl(MethodImplOptions.InternalCall)]
        void SetNodeState([In] eBelraVexDeviceSetState state);
        [DispId(0x60030063), MethodImpl(MethodImplOptions.InternalCall)]
        void Reset();
        [DispId(0x60030064), MethodImpl(MethodImplOptions.InternalCall)]
        void ClearStatistics();
        [DispId(0x60030065), MethodImpl(MethodImplOptions.InternalCall)]
        void DownloadConfigurations([In] eBelraVexDownloadCP typeDownload);
        [DispId(0x60030066), MethodImpl(MethodImplOptions.InternalCall)]
        void uploadConfigurations([In] eBelraVexUploadCP typeUpload);
        [DispId(0x60030067), MethodImpl(MethodImplOptions.InternalCall)]
        void ClearConfigurations([In] eBelraVexClearCP typeClear);
        [DispId(0x60030068), MethodImpl(MethodImplOptions.InternalCall)]
        void DSMark([MarshalAs(UnmanagedType.Struct), In] object vrProps);
        [DispId(0x60030069), MethodImpl(MethodImplOptions.InternalCall)]
        void DSUnmark();
        /// <summary>
        /// An indexed property keyed by the eBelraVexDSprop enum; its setter below reuses DispId
        /// 0x68030001.
        /// </summary>
        [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_DSprop([In] eBelraVexDSprop prop);
        [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)]
        void set_DSprop([In] eBelraVexDSprop prop, [MarshalAs(UnmanagedType.Struct), In] object p1);
        /// <summary>
        /// Both value and quality are in/out ref parameters, so the caller must pass initialized
        /// variables, and the results come back through them; value crosses as a VARIANT in each
        /// direction.
        /// </summary>
        [DispId(0x6003006A), MethodImpl(MethodImplOptions.InternalCall)]
        void GetDSvalue([In] eBelraVexDSValueMode mode, [MarshalAs(UnmanagedType.Struct), In, Out] ref object value, [In, Out] ref eBelraVexQuality quality);
        [DispId(0x6003006B), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDSvalue([MarshalAs(UnmanagedType.Struct), In] object value);
        /// <summary>
        /// vrProps is passed by reference as a VARIANT, so the COM side can replace the caller's
        /// object.
        /// </summary>
        [DispId(0x6003006C), MethodImpl(MethodImplOptions.InternalCall)]
        void DSLaunchAuto([MarshalAs(UnmanagedType.Struct), In, Out] ref object vrProps);
        [DispId(0x6003006D), MethodImpl(MethodImplOptions.InternalCall)]
        void SetAsCommissioned();
        /// <summary>
        /// The int mask is passed through unchanged, and the outcome comes back as an
        /// eBelraVexVerifyInterfaceResult value.
        /// </summary>
        [DispId(0x6003006E), MethodImpl(MethodImplOptions.InternalCall)]
        eBelraVexVerifyInterfaceResult VerifyNetworkInterface([In] int maskVerify);
    }

    /// <summary>
    /// Device collection offering lookup by id, by neuron id or by a VARIANT element, several ways
    /// to add, and removal.
    /// </summary>
    [ComImport, TypeLibType(((short)4304)), Guid("15E60EDD-A756-4EB8-B150-8EC6A43FF029")]
    public interface _BelraVexDevices
    {
        [DispId(0x60030014), MethodImpl(MethodImplOptions.InternalCall)]
        void AddObject([In] int id);
        /// <summary>
        /// DispId 0 marks the default member, so late-bound clients that index the collection
        /// directly call this; the VARIANT element leaves the key type open in this signature.
        /// </summary>
        [DispId(0), TypeLibFunc(((short)512)), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexDevice get_item([MarshalAs(UnmanagedType.Struct), In] object element);
        [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexDevice get_itemById([In] int id);
        /// <summary>
        /// Looks a device up by a string id passed as a BSTR.
        /// </summary>
        [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexDevice get_itemByNeuronId([MarshalAs(UnmanagedType.BStr), In] string nid);
        /// <summary>
        /// Name is passed as a BSTR, and number and rankFirst as ints; the created device is
        /// returned as an interface pointer.
        /// </summary>
        [DispId(0x60030015), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexDevice AddFromTemplate([MarshalAs(UnmanagedType.BStr), In] string Name, [In] int number, [In] int rankFirst);
        [DispId(0x60030016), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexDevice AddToDiscovered([MarshalAs(UnmanagedType.BStr), In] string Name, [MarshalAs(UnmanagedType.BStr), In] string neuronId);
        /// <summary>
        /// isNewTemplate is in/out, so the caller supplies an initial bool and reads back whatever
        /// value the COM side leaves in it.
        /// </summary>
        [DispId(0x60030017), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexDevice AddFromNetwork([MarshalAs(UnmanagedType.BStr), In] string Name, [MarshalAs(UnmanagedType.BStr), In] string neuronId, [In, Out] ref bool isNewTemplate);
        /// <summary>
        /// Remove takes the same VARIANT element form as get_item, and RemoveById takes the integer
        /// id instead.
        /// </summary>
        [DispId(0x60030018), MethodImpl(MethodImplOptions.InternalCall)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object element);
        [DispId(0x60030019), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveById([In] int id);
        [DispId(0x6003001A), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveAll();
    }

    /// <summary>
    /// Same accessor pattern as the configuration and device interfaces on DispIds 0x6803000A to
    /// 0x68030007, plus a single Remove operation.
    /// </summary>
    [ComImport, TypeLibType(((short)4304)), Guid("9FE2DB78-EAF1-4CD9-AC12-832DB20202AC")]
    public interface _BelraVexExtension
    {
        [DispId(0x6803000A), MethodImpl(MethodImplOptions.InternalCall)]
        VBA.VbVarType get_fieldType([In] int Index);
        [DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        [DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall)]
        void set_fieldValue([In] int Index, [MarshalAs(UnmanagedType.Struct), In] object p1);
        [DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([MarshalAs(UnmanagedType.Struct), In] object field);
        [DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall)]
        void set_directDBfield([MarshalAs(UnmanagedType.Struct), In] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
        [DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([MarshalAs(UnmanagedType.Struct), In] object field);
        [DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall)]
        void set_propertyValue([MarshalAs(UnmanagedType.Struct), In] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
        /// <summary>
        /// Takes no arguments, so it acts on the extension object it is called on.
        /// </summary>
        [DispId(0x60030015), MethodImpl(MethodImplOptions.InternalCall)]
        void Remove();
    }

    /// <summary>
    /// Extension collection; unlike the configuration collection it can also create and remove
    /// entries.
    /// </summary>
    [ComImport, TypeLibType(((short)4304)), Guid("BDD735CF-BD7F-42D3-A0B4-385035347988")]
    public interface _BelraVexExtensions
    {
        [DispId(0x6003000C), MethodImpl(MethodImplOptions.InternalCall)]
        void AddObject([In] int id);
        [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexExtension get_itemById([In] int id);
        /// <summary>
        /// Creates an entry from a BSTR name and returns it as an interface pointer.
        /// </summary>
        [DispId(0x6003000D), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexExtension Add([MarshalAs(UnmanagedType.BStr), In] string Name);
        [DispId(0x6003000E), MethodImpl(MethodImplOptions.InternalCall)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object element);
        [DispId(0x6003000F), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveById([In] int id);
        /// <summary>
        /// Takes no arguments.
        /// </summary>
        [DispId(0x60030010), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveAll();
    }
}
