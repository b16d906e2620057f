/*
 * Declares a COM interface for a network variable. It covers type change, removal, fetching, and
 * the DS marking and value calls, along with the shared field and property accessors. Calls bind
 * by Guid, DispId and member order, so members must not be reordered.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;
    using VBA;

    [ComImport, Guid("3156DB1B-8641-46A3-A191-E6EB68ABF0C5"), TypeLibType((short) 0x10d0)]
    public interface _BelraVexNetworkVariable
    {
        /// <summary>
        /// Takes an int type index rather than a VbVarType or enum value.
        /// </summary>
        [DispId(0x60030049)]
        void ChangeType([In] int newTypeIndex);
        /// <summary>
        /// DSMark takes its properties as one VARIANT, while DSUnmark takes no argument.
        /// </summary>
        [DispId(0x6003004a)]
        void DSMark([In, MarshalAs(UnmanagedType.Struct)] object vrProps);
        [DispId(0x6003004b)]
        void DSUnmark();
        [DispId(0x6003004e)]
        void FetchWithEvent();
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803003b)]
        object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x6803003b)]
        void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        /// <summary>
        /// The value and the quality are passed by reference as VARIANT* and enum*. The caller
        /// supplies initial values and reads both back after the call, with the mode choosing how
        /// the value is obtained.
        /// </summary>
        [DispId(0x6003004c)]
        void GetDSvalue([In] eBelraVexDSValueMode mode, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object value, [In, Out] ref eBelraVexQuality quality);
        /// <summary>
        /// This is an indexed property keyed by the eBelraVexDSprop enum instead of a field
        /// VARIANT.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x68030000)]
        object get_DSprop([In] eBelraVexDSprop prop);
        [DispId(0x68030000)]
        void set_DSprop([In] eBelraVexDSprop prop, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803003c)]
        object get_fieldValue([In] int Index);
        [DispId(0x6803003c)]
        void set_fieldValue([In] int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);
        [return: MarshalAs(UnmanagedType.Struct)]
        [DispId(0x6803003a)]
        object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(0x6803003a)]
        void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// Writes the value as a single VARIANT, with no mode or quality, unlike GetDSvalue.
        /// </summary>
        [DispId(0x6003004d)]
        void SetDSvalue([In, MarshalAs(UnmanagedType.Struct)] object value);
        [DispId(0x6803003d)]
        VbVarType get_fieldType([In] int Index);
        [DispId(0x60030048)]
        void Remove();
    }
}
