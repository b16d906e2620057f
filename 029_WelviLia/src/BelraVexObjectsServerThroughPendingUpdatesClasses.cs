/*
 * Declares the managed side of COM interop for an objects server and its pending-update objects:
 * three COM class wrappers and one hidden interface, none of whose members have managed bodies.
 * Every extern member is InternalCall, so the runtime forwards each call to the underlying COM
 * object, marshalling strings as BSTR and object arguments and results as VARIANT. Creating one of
 * the ComImport classes with new asks COM for an instance of the CLSID in its Guid attribute.
 * Properties that take an argument appear as SpecialName get_/set_ method pairs sharing one
 * DispId, because C# cannot declare named properties with parameters.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using VBA;


    /// <summary>
    /// This Guid is the CLSID the runtime passes to COM when the class is instantiated with new;
    /// changing it makes creation target a different COM class.
    /// </summary>
    [Guid("70552043-B6D7-452E-A69D-6BCEF6ED5919")]
    [ComImport, TypeLibType((short) 2), ComSourceInterfaces("WelviLia.__BelraVexObjectsServer\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexObjectsServerClass : _BelraVexObjectsServer, BelraVexObjectsServer, __BelraVexObjectsServer_Event
    {
        // Methods
        [DispId(0x6003008e), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Free();
        /// <summary>
        /// The returned BSTR is converted to a managed string; Index is passed by value as a 32-bit
        /// integer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x68030053), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern string get_fieldName([In] int Index);
        /// <summary>
        /// The get and set of fieldValue share DispId 0x68030052, so late-bound COM callers see one
        /// indexed property with a get and a put rather than two methods.
        /// </summary>
        [DispId(0x68030052), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In] int Index);
        /// <summary>
        /// The new value travels as a VARIANT, so any type can cross the boundary; whether the
        /// server accepts it is decided on the COM side.
        /// </summary>
        [DispId(0x68030052), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_fieldValue([In] int Index, [MarshalAs(UnmanagedType.Struct), In] object p1);
        [DispId(0x68030051), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Unlike the field accessors, propertyValue is keyed by a VARIANT rather than an int, so
        /// the key's type is not fixed at the interop boundary.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030050), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x68030050), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(0x6003008f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CloseAll();
        /// <summary>
        /// Setter and getter of eventSubscribed share DispId 0x6803004c and take the event as an
        /// eBelraVexEvents value before the new bool.
        /// </summary>
        [DispId(0x6803004c), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_eventSubscribed([In] eBelraVexEvents evt, [In] bool p1);
        [DispId(0x6803004c), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern bool get_eventSubscribed([In] eBelraVexEvents evt);
        /// <summary>
        /// servicePinSubscribed is write-only from managed code: neither this class nor the
        /// interface below declares a get_ for it.
        /// </summary>
        [DispId(0x6803004b), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_servicePinSubscribed([In, MarshalAs(UnmanagedType.BStr)] string filterPid, [In] bool p1);
        [DispId(0x60030090), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DisableAllEvents();
        [DispId(0x60030091), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetApplication([In, MarshalAs(UnmanagedType.BStr)] string applicationKey, [In] eBelraVexTypeApplication applicationType);
        [DispId(0x60030092), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetCustomerIdentifier([In, MarshalAs(UnmanagedType.BStr)] string identifier);
        /// <summary>
        /// Modelled as a property getter that needs an argument, so it is a get_ method instead of
        /// a C# property.
        /// </summary>
        [DispId(0x68030048), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern bool get_clientIsConnected([In, MarshalAs(UnmanagedType.BStr)] string identifier);
        [DispId(0x60030093), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool DisconnectClient([In, MarshalAs(UnmanagedType.BStr)] string identifier, [In] bool allClients);
    }

    /// <summary>
    /// TypeLibType 0x10 is the FHidden flag and the Guid is the interface IID. With no
    /// InterfaceType attribute the runtime treats the interface as dual, so early-bound calls
    /// follow declaration order; reordering or removing members would shift vtable slots and call
    /// the wrong COM method.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10), Guid("95CBF864-1BC4-408E-AAED-5E2BA2DFAB05")]
    public interface BelraVexObjectsServer___v0
    {
        /// <summary>
        /// Plain properties use the 0x6803.... DispId range, counting down from here to 0x68030048,
        /// while methods such as Free use 0x6003008e onward.
        /// </summary>
        [DispId(0x68030066)]
        int instanceIdentifier { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030066)] get; }
        [DispId(0x6003008e), MethodImpl(MethodImplOptions.InternalCall)]
        void Free();
        /// <summary>
        /// IndexerName lets C# callers write server[id] while COM and other languages see a
        /// property named cloneProject; the result is marshalled as a COM interface pointer wrapped
        /// for managed use.
        /// </summary>
        [IndexerName("cloneProject"), DispId(0x68030065)]
        BelraVexProject this[[In] int id] { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030065)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// clientId is one of the few plain properties here with both get and set, sharing one
        /// DispId for the pair.
        /// </summary>
        [DispId(0x68030064)]
        int clientId { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030064)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030064)] [param: In] set; }
        [DispId(0x68030063)]
        bool isMacroCollection { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030063)] get; }
        [DispId(0x68030062)]
        int id { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030062)] get; }
        [DispId(0x68030061)]
        eBelraVexClasses classId { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030061)] get; }
        [DispId(0x68030060)]
        int macroObjectsId { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030060)] get; }
        [DispId(0x6803005f)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005f)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6803005e)]
        string initials { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005e)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005e)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x6803005d)]
        string catalogPath { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005d)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005d)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x6803005c)]
        string path { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005c)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6803005b)]
        string projectsPath { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005b)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6803005a)]
        string backupPath { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803005a)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x68030059)]
        string sourceDatabasePath { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030059)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x68030058)]
        string spiDataFile { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030058)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x68030057)]
        string stdXcvrFile { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030057)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x68030056)]
        string stdxcvrExtendedFile { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030056)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Although the name suggests a count, this value is declared as a BSTR and arrives as a
        /// string; callers needing a number must convert it themselves.
        /// </summary>
        [DispId(0x68030055)]
        string maximumNumberOfDevices { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030055)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// fieldsCount is an int, and the fieldName, fieldValue and fieldType accessors that follow
        /// all take an int Index.
        /// </summary>
        [DispId(0x68030054)]
        int fieldsCount { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030054)] get; }
        /// <summary>
        /// Attribute order on these declarations differs from the class above, but only the DispId
        /// and marshalling matter; both must stay equal to the class's for the same member.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x68030053), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        string get_fieldName([In] int Index);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030052)]
        object get_fieldValue([In] int Index);
        [DispId(0x68030052), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_fieldValue([In] int Index, [MarshalAs(UnmanagedType.Struct), In] object p1);
        [DispId(0x68030051), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        VbVarType get_fieldType([In] int Index);
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030050), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x68030050), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [MarshalAs(UnmanagedType.Struct), In] object p1);
        /// <summary>
        /// Child objects such as projects, availableInterfaces, stdxcvrs and lontalkParams are
        /// returned as interface pointers and surfaced as runtime callable wrappers of the declared
        /// interface types.
        /// </summary>
        [DispId(0x6803004f)]
        BelraVexProjects projects { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004f)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6803004e)]
        BelraVexAvailableInterfaces availableInterfaces { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004e)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6003008f), MethodImpl(MethodImplOptions.InternalCall)]
        void CloseAll();
        [DispId(0x6803004d)]
        BelraVexStdXcvrs stdxcvrs { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004d)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6803004c), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_eventSubscribed([In] eBelraVexEvents evt, [In] bool p1);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803004c)]
        bool get_eventSubscribed([In] eBelraVexEvents evt);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803004b)]
        void set_servicePinSubscribed([MarshalAs(UnmanagedType.BStr), In] string filterPid, [In] bool p1);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030090)]
        void DisableAllEvents();
        [DispId(0x6803004a)]
        BelraVexLonTalkParams lontalkParams { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803004a)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// applicationType can only be read here; SetApplication below takes a value of the same
        /// eBelraVexTypeApplication type together with a key string.
        /// </summary>
        [DispId(0x68030049)]
        eBelraVexTypeApplication applicationType { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030049)] get; }
        [DispId(0x60030091), MethodImpl(MethodImplOptions.InternalCall)]
        void SetApplication([In, MarshalAs(UnmanagedType.BStr)] string applicationKey, [In] eBelraVexTypeApplication applicationType);
        [DispId(0x60030092), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCustomerIdentifier([MarshalAs(UnmanagedType.BStr), In] string identifier);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030048)]
        bool get_clientIsConnected([In, MarshalAs(UnmanagedType.BStr)] string identifier);
        /// <summary>
        /// Returns a bool from COM alongside the identifier and allClients flag passed in.
        /// </summary>
        [DispId(0x60030093), MethodImpl(MethodImplOptions.InternalCall)]
        bool DisconnectClient([MarshalAs(UnmanagedType.BStr), In] string identifier, [In] bool allClients);
    }

    /// <summary>
    /// Wrapper for a single pending-update COM object; it has no TypeLibType or event source
    /// attributes, so no events can be attached through it.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("112A1692-34C1-4DF4-8091-C4F2359989A1")]
    public class BelraVexPendingUpdateClass : _BelraVexPendingUpdate, BelraVexPendingUpdate
    {
        // Methods
        [DispId(0x6803000b), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern VbVarType get_fieldType([In] int Index);
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x6803000a)]
        public virtual extern object get_fieldValue([In] int Index);
        [DispId(0x6803000a), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// directDBfield uses DispId 0x68030009 and propertyValue 0x68030008, so the two
        /// VARIANT-keyed accessors reach distinct COM properties even though their signatures
        /// match.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        public virtual extern void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// As on the server class, the get and set of propertyValue share one DispId, forming a
        /// single parameterised property on the COM side.
        /// </summary>
        [DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030008), SpecialName]
        public virtual extern void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }

    /// <summary>
    /// Collection wrapper for pending updates; its members are declared in the same InternalCall
    /// style and forwarded to the COM object.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("2EDC18C1-A453-40EB-B783-9C19B4F2A99D")]
    public class BelraVexPendingUpdatesClass : _BelraVexPendingUpdates, BelraVexPendingUpdates
    {
        // Methods
        [DispId(0x6003000b), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddObject([In] int id);
        /// <summary>
        /// get_itemById returns the BelraVexPendingUpdate interface, whose COM implementation is
        /// the class declared above.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexPendingUpdate get_itemById([In] int id);
    }
}
