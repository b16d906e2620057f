/*
 * Declares the COM interface for project settings, with the same shape as the pending-update
 * record: fieldType and fieldValue by numeric Index, plus directDBfield and propertyValue keyed by
 * a VARIANT field. The getters and setters pair up by shared DispId into read-write properties,
 * and field values cross the boundary as VARIANT so any automation type can be passed.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using MarshalAsAttribute = System.Runtime.InteropServices.MarshalAsAttribute;

namespace WelviLia
{

    [ComImport]
    [TypeLibType((short)4304)]
    [Guid("7DE0886F-D40E-43EC-A36E-94CBD55EBCD1")]
    public interface _BelraVexProjectSettings
    {
        /// <summary>
        /// Returns a VBA.VbVarType, so callers can check what variant type the indexed field holds
        /// before reading fieldValue.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027116)]
        VBA.VbVarType get_fieldType([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027115)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027115)]
        void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027114)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027114)]
        void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027113)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027113)]
        void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
    }

}
