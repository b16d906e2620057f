/*
 * Declares a COM-imported class whose extern members are carried out by the COM object behind the
 * class GUID, giving VARIANT access to values by field index, by a field object and by a property
 * object.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using VBA;


    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("889380A2-D097-48AF-B0D3-883384E45060")]
    public class BelraVexGroupClass : _BelraVexGroup, BelraVexGroup
    {
        // virtual methods
        [DispId(1745027082)]
        public virtual extern VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Each set_ method shares its DispId with the matching get_ method further down, which is
        /// how dispatch joins them into one property; get_fieldType reports the VBA variant type
        /// code for the value at the same Index.
        /// </summary>
        [DispId(1745027081)]
        public virtual extern void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027080)]
        public virtual extern void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027079)]
        public virtual extern void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027081)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In] int Index);
        [DispId(1745027080)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(1745027079)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
    }
}
