/*
 * Declares .NET views of COM types, so managed code can drive native objects: templates and their
 * collection, direct-message addressing and sending, address entries, aliases, channels and their
 * collections. Every method is extern with InternalCall and a runtime code type, so the CLR
 * forwards each call to the COM object behind the wrapper and no managed body runs. The
 * record-like types share one shape: an indexed field value with its variant type, a value keyed
 * by a database field, and a named property. Each of these is a getter and setter pair under one
 * DispId. Collections return their members as interface pointers.
 */
namespace WelviLia
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None stops the runtime from generating a class interface, so callers
    /// reach these members only through the two interfaces listed. With ComImport, constructing the
    /// class asks COM for an instance using the Guid.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("7470872D-10D7-4F79-9247-29328ACA7EC4")]
    [ComImport()]
    public class BelraVexTemplateClass : _BelraVexTemplate, BelraVexTemplate
    {
        /// <summary>
        /// Reports the variant type of the field at Index. Read it before casting the object from
        /// get_fieldValue, because that object's managed type follows whatever variant the COM side
        /// stores.
        /// </summary>
        [DispId(0x68030027)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual VBA.VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// The result crosses as a VARIANT and is unwrapped to a boxed value. It shares its DispId
        /// with set_fieldValue, which is how COM pairs a property get and put, so the two ids must
        /// stay equal.
        /// </summary>
        [DispId(0x68030026)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public extern virtual object get_fieldValue([In] int Index);
        /// <summary>
        /// p1 is packed into a VARIANT from its managed type, so an int arrives as a four-byte
        /// integer and a string as a BSTR. Pass the type the field expects, as reported by
        /// get_fieldType.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030026)]
        public extern virtual void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// The key is a VARIANT too, so the managed type chosen for field decides what the COM side
        /// receives. For example, an int key and a string key reach it as different variant types.
        /// </summary>
        [DispId(0x68030025)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public extern virtual object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// This setter must keep the DispId of get_directDBfield so both resolve to one COM
        /// property.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030025)]
        public extern virtual void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// This is a separate COM property from directDBfield, with its own DispId, although its
        /// signature is the same.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030024)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public extern virtual object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Writes the value that get_propertyValue reads for the same key.
        /// </summary>
        [DispId(0x68030024)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Nothing comes back. Because these methods do not preserve signatures, a failing HRESULT
        /// from the COM side surfaces as a managed exception.
        /// </summary>
        [DispId(0x60030032)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void Remove();
    }

    /// <summary>
    /// This coclass declares only the collection members it implements, and it must keep the same
    /// DispIds as the _BelraVexTemplates interface it exposes.
    /// </summary>
    [Guid("5DCF313B-E228-473D-B68F-F6470ACD9B2F")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport()]
    public class BelraVexTemplatesClass : _BelraVexTemplates, BelraVexTemplates
    {
        /// <summary>
        /// Takes only an integer id and returns nothing, so a caller that needs the member must
        /// fetch it afterwards with get_itemById.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6003001B)]
        public extern virtual void AddObject([In] int id);
        /// <summary>
        /// The member comes back as an interface pointer wrapped in a runtime callable wrapper. A
        /// null pointer from COM becomes null here.
        /// </summary>
        [DispId(0x68030010)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public extern virtual BelraVexTemplate get_itemById([In] int id);

        /// <summary>
        /// The managed string is copied into a BSTR for the call and freed afterwards, so the COM
        /// side must not keep the pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x6803000F)]
        public extern virtual BelraVexTemplate get_itemByProgramID([In, MarshalAs(UnmanagedType.BStr)] string programId);
        /// <summary>
        /// Both strings cross as BSTRs. The template comes back directly as an interface pointer,
        /// so the caller need not look it up again by id.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x6003001C)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual BelraVexTemplate AddTemplateFromXif([In, MarshalAs(UnmanagedType.BStr)] string Name, [In, MarshalAs(UnmanagedType.BStr)] string xifFullPathName);

        /// <summary>
        /// element crosses as a VARIANT, so the same method accepts any form of reference the COM
        /// side understands. RemoveById is the integer-only path.
        /// </summary>
        [DispId(0x6003001D)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void Remove([In, MarshalAs(UnmanagedType.Struct)] object element);
        /// <summary>
        /// Takes a plain id and needs no element wrapper.
        /// </summary>
        [DispId(0x6003001E)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void RemoveById([In] int id);
        /// <summary>
        /// Takes no arguments and returns nothing, and errors arrive only as exceptions.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6003001F)]
        public extern virtual void RemoveAll();
    }

    /// <summary>
    /// FDual with FDispatchable means the interface works both through IDispatch by DispId and
    /// through the vtable. With no InterfaceType attribute it is treated as dual, so member order
    /// here fixes vtable slots, and reordering members would call the wrong native method.
    /// </summary>
    [Guid("FEAFC700-C861-4859-B7EF-7FB2BF02401F")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexDirectMessaging
    {
        /// <summary>
        /// Takes one subnet number and returns nothing. The addressing state it sets lives in the
        /// COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x60030008)]
        void SetAsBroadcast([In] int subnetId);
        /// <summary>
        /// bool parameters on COM interface methods marshal as VARIANT_BOOL by default, so isHuge
        /// reaches the native side as -1 for true and 0 for false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x60030009)]
        void SetAsGroup([In] int groupId, [In] bool isHuge, [In] int member, [In] int size);
        /// <summary>
        /// Takes a single integer tag.
        /// </summary>
        [DispId(0x6003000a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void SetAsImplicit([In] int tag);
        /// <summary>
        /// The only addressing setter with no arguments.
        /// </summary>
        [DispId(0x6003000b)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void SetAsLocal();
        /// <summary>
        /// Unlike the numeric setters, this one takes a string, which is marshalled as a BSTR.
        /// </summary>
        [DispId(0x6003000c)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void SetAsNeuronId([In, MarshalAs(UnmanagedType.BStr)] string neuronId);
        /// <summary>
        /// Needs both the subnet and the node number. SetAsBroadcast takes the subnet alone.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6003000d)]
        void SetAsSubnetNode([In] int subnetId, [In] int nodeId);
        /// <summary>
        /// rCode, rLength and rData are passed by reference in both directions, so callers must
        /// initialise them before the call; the reply values overwrite them when the call returns.
        /// The returned eBelraVexDrvErr carries the driver status, so check it before trusting the
        /// reply fields.
        /// </summary>
        [DispId(0x6003000e)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        eBelraVexDrvErr SendMessageAndWait([In] bool toRouterFar, [In] eBelraVexLontalkService service, [In] int code, [In, MarshalAs(UnmanagedType.Struct)] object data, [In, Out] ref int rCode, [In, Out] ref int rLength, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object rData);
    }

    /// <summary>
    /// Exposes only lookup by id. Adding or removing entries is not part of this interface.
    /// </summary>
    [Guid("70BA6666-2D01-4148-BCE5-0F6C21984DFB")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexAddressEntries
    {
        /// <summary>
        /// Its DispId matches get_itemById on _BelraVexAliases and _BelraVexChannels. That is
        /// allowed because DispIds only need to be unique within one interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x68030001)]
        BelraVexAddressEntry get_itemById([In] int id);
    }

    /// <summary>
    /// Same record shape as the template class, but with its own DispId numbers. Copying members
    /// between these interfaces needs the ids taken from this interface's type library entry.
    /// </summary>
    [Guid("E96AE475-2058-4D37-8F5E-C17665B46E02")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexAddressEntry
    {
        /// <summary>
        /// Index selects the same field that get_fieldValue and set_fieldValue use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030013)]
        VBA.VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Shares DispId 0x68030012 with set_fieldValue.
        /// </summary>
        [DispId(0x68030012)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        /// <summary>
        /// p1's managed type sets the variant type sent.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030012)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Reads the value stored under the given database field key.
        /// </summary>
        [DispId(0x68030011)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Pairs with get_directDBfield by DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030011)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Keyed by a VARIANT like directDBfield, but a distinct COM property.
        /// </summary>
        [DispId(0x68030010)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Writes the property that get_propertyValue reads.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030010)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }

    /// <summary>
    /// Alias records follow the same get and set pattern. Changing one DispId in a pair without the
    /// other splits the property.
    /// </summary>
    [Guid("73425EC7-5A60-42AF-8163-8CE0BA62DDD2")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexAlias
    {
        /// <summary>
        /// Variant type code for the alias field at Index.
        /// </summary>
        [DispId(0x6803000e)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        VBA.VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Boxed value whose type matches get_fieldType.
        /// </summary>
        [DispId(0x6803000d)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        /// <summary>
        /// Setter sharing DispId 0x6803000d.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6803000d)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Keyed read. The key crosses as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803000c)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Keyed write paired with the read above.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6803000c)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Named property read.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6803000b)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Named property write.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6803000b)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }

    /// <summary>
    /// Offers adding by id and lookup by id, and nothing more.
    /// </summary>
    [Guid("48C946B7-ED18-4F55-A81B-6B15685CF4F9")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexAliases
    {
        /// <summary>
        /// Returns nothing, so fetch the alias afterwards through get_itemById.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6003000d)]
        void AddObject([In] int id);
        /// <summary>
        /// A null pointer from COM becomes null here.
        /// </summary>
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        BelraVexAlias get_itemById([In] int id);
    }

    /// <summary>
    /// Channel records add Remove and default-subnet management to the common field pattern. Vtable
    /// order matters here as in every dual interface in this file.
    /// </summary>
    [Guid("ECD64507-BD54-4A78-A5C5-BC1C19C51752")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexChannel
    {
        /// <summary>
        /// Variant type code for the channel field at Index.
        /// </summary>
        [DispId(0x6803001b)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        VBA.VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Getter paired with set_fieldValue.
        /// </summary>
        [DispId(0x6803001a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        /// <summary>
        /// Setter. The DispId must match the getter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6803001a)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Keyed read of a database field.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030019)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Keyed write paired with get_directDBfield.
        /// </summary>
        [DispId(0x68030019)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Named property read.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x68030018)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        /// <summary>
        /// Named property write.
        /// </summary>
        [DispId(0x68030018)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Returns nothing, and failures arrive as exceptions.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x60030026)]
        void Remove();
        /// <summary>
        /// The subnet crosses as a COM interface pointer, so it must be an object that implements
        /// BelraVexSubnet on the COM side.
        /// </summary>
        [DispId(0x60030027)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void AddDefaultSubnet([In, MarshalAs(UnmanagedType.Interface)] BelraVexSubnet subnet);
        /// <summary>
        /// Takes the same interface type as AddDefaultSubnet.
        /// </summary>
        [DispId(0x60030028)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void RemoveDefaultSubnet([In, MarshalAs(UnmanagedType.Interface)] BelraVexSubnet subnet);
    }

    /// <summary>
    /// Unlike the alias collection, this one can also create channels and remove them singly or all
    /// at once.
    /// </summary>
    [Guid("9A0B3812-D9E2-4BA1-A12F-87D0A30F7660")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _BelraVexChannels
    {
        /// <summary>
        /// Takes only an id and returns nothing.
        /// </summary>
        [DispId(0x6003000c)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void AddObject([In] int id);
        /// <summary>
        /// Returns a wrapped channel interface.
        /// </summary>
        [DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        BelraVexChannel get_itemById([In] int id);
        /// <summary>
        /// Here defaultSubnet is a plain integer, whereas AddDefaultSubnet on a channel takes a
        /// subnet interface. The new channel is returned directly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x6003000d)]
        BelraVexChannel Add([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] int transceiver_std_id, [In] int defaultSubnet);
        /// <summary>
        /// element crosses as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6003000e)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object element);
        /// <summary>
        /// Integer-only removal.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x6003000f)]
        void RemoveById([In] int id);
        /// <summary>
        /// Takes no arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(0x60030010)]
        void RemoveAll();
    }
}
