/*
 * Declares a COM interface for reading and writing a message tag's fields and properties. It has
 * the same accessor set as the other item interfaces, under its own DispIds. Members must stay in
 * this order, because calls bind by vtable position as well as DispId.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;
    using VBA;

    [ComImport, TypeLibType((short) 0x10d0), Guid("D1A9002A-4450-4F33-902A-82023860A11A")]
    public interface _BelraVexMessageTag
    {
        /// <summary>
        /// Each get_ and set_ pair with a shared DispId is one indexed property. The key and the
        /// values pass as VARIANTs.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803000b)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x6803000b)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(0x6803000c)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);
        [DispId(0x6803000c)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Reports the VbVarType of the field at the same Index used by get_fieldValue.
        /// </summary>
        [DispId(0x6803000d)]
        VbVarType get_fieldType([In] int Index);
        [DispId(0x6803000a)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x6803000a)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }
}
