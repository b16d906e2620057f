/*
 * Declares a COM-imported class whose extern members are carried out by the COM object behind the
 * class GUID. Values travel as VARIANTs and are read by field index, by a field object or by a
 * property object. They are written with the new value passed as p1.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using VBA;


    [ComImport()]
    [GuidAttribute("CB21CC60-8FCF-49E2-BB9A-C2F8D8CCAAF4")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class BelraVexFolderClass : _BelraVexFolder, BelraVexFolder
    {
        // virtual methods
        [DispId(1745027084)]
        public virtual extern VbVarType get_fieldType([In] int Index);
        /// <summary>
        /// Shares DispId 1745027083 with get_fieldValue below, so dispatch treats the pair as one
        /// indexed property with this method as its put accessor; directDBfield and propertyValue
        /// are paired the same way.
        /// </summary>
        [DispId(1745027083)]
        public virtual extern void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027082)]
        public virtual extern void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027081)]
        public virtual extern void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027083)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In] int Index);
        [DispId(1745027082)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(1745027081)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(1610809367)]
        public virtual extern void Remove();
    }
}
