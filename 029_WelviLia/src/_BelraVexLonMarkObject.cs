/*
 * Declares a COM interface whose members send a command to an object and read or write its fields
 * and properties. Calls bind by the Guid and by member order as well as DispId, so members must
 * keep this order.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;
    using VBA;

    [ComImport, TypeLibType((short) 0x10d0), Guid("130DDE29-CF01-4F9F-BB30-8E3E9D78A924")]
    public interface _BelraVexLonMarkObject
    {
        [DispId(0x68030000)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BelraVexLMObjectStatus get_sendCommand([In] eBelraVexObjectCde command);
        /// <summary>
        /// A get_ and a set_ that share one DispId form one indexed COM property.
        /// UnmanagedType.Struct marshals each object argument and result as a VARIANT.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030011)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x68030011)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030012)]
        object get_fieldValue([In] int Index);
        [DispId(0x68030012)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030010)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x68030010)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// Takes the same Index as get_fieldValue and reports that field's type as a VBA VbVarType
        /// code.
        /// </summary>
        [DispId(0x68030013)]
        VbVarType get_fieldType([In] int Index);
    }
}
