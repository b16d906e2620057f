/*
 * Declares a COM-imported collection class whose extern members are carried out by the COM object
 * behind the class GUID. Items are added by integer id or by name, with the latter returning a
 * BelraVexFolder interface pointer, and are removed one at a time, by id, or all at once.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;


    [ComImport()]
    [GuidAttribute("8C133D9E-A654-4E7C-BFCA-B83FA261F9E0")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class BelraVexFoldersClass : _BelraVexFolders, BelraVexFolders
    {
        // virtual methods
        [DispId(1610809356)]
        public virtual extern void AddObject([In] int id);
        [DispId(1610809357)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexFolder Add([In] [MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(1610809358)]
        public virtual extern void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
        [DispId(1610809359)]
        public virtual extern void RemoveById([In] int id);
        [DispId(1610809360)]
        public virtual extern void RemoveAll();
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexFolder get_itemById([In] int id);
    }
}
