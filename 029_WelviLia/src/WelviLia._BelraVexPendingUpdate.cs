/*
 * Declares the COM interface for a pending update record, which exposes its data three ways: by
 * numeric field Index, through directDBfield with a VARIANT field key, and through propertyValue
 * with a VARIANT field key. Each get/set pair shares a DispId, which makes it one read-write COM
 * property. get_fieldType reports the VBA variant type of an indexed field.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using MarshalAsAttribute = System.Runtime.InteropServices.MarshalAsAttribute;

namespace WelviLia
{

    /// <summary>
    /// The Guid must match the native interface id, because a cast to this type asks the object for
    /// that id and throws if it is not supported.
    /// </summary>
    [ComImport]
    [TypeLibType((short)4304)]
    [Guid("6629C58D-9898-41D8-8F8C-D778833581F6")]
    public interface _BelraVexPendingUpdate
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027083)]
        VBA.VbVarType get_fieldType([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027082)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027082)]
        void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027081)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027081)]
        void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027080)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027080)]
        void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
    }

}
