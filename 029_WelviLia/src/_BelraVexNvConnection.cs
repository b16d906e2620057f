/*
 * Declares a COM interface for a connection between network variables. It manages its member
 * variables, saves and removes itself, restores channel defaults, and exposes the shared field and
 * property accessors. Calls bind by Guid, DispId and vtable order, so the declaration order must
 * stay unchanged.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;
    using VBA;

    [ComImport, TypeLibType((short) 0x10d0), Guid("7DF11785-5CA7-4715-AA07-31B24B18EC10")]
    public interface _BelraVexNvConnection
    {
        /// <summary>
        /// Passes the variable as a COM interface pointer. RemoveNvById drops a member by int id
        /// instead.
        /// </summary>
        [DispId(0x6003002b)]
        void AddNv([In, MarshalAs(UnmanagedType.Interface)] BelraVexNetworkVariable nv);
        [DispId(0x6003002a)]
        void PrepareForEdition();
        [DispId(0x60030030)]
        void Remove();
        [DispId(0x6003002c)]
        void RemoveNV([In, MarshalAs(UnmanagedType.Interface)] BelraVexNetworkVariable nv);
        [DispId(0x6003002d)]
        void RemoveNvById([In] int id);
        /// <summary>
        /// Takes no arguments and returns nothing, so any result shows up only through later reads
        /// of fields or properties.
        /// </summary>
        [DispId(0x6003002e)]
        void RestoreChannelDefaults();
        [DispId(0x6003002f)]
        void Save();
        /// <summary>
        /// The get_ and set_ pairs below share DispIds and act as indexed properties, with VARIANT
        /// keys and values.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803001d)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x6803001d)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803001e)]
        object get_fieldValue([In] int Index);
        [DispId(0x6803001e)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(0x6803001f)]
        VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Marshals the result as the default COM boolean for a network variable given by its int
        /// id.
        /// </summary>
        [DispId(0x68030000)]
        bool get_nvHasSpecificSettings([In] int idNetworkVariable);
        [DispId(0x6803001c)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x6803001c)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }
}
