/*
 * Declares a COM-imported collection class whose extern members are carried out by the COM object
 * behind the class GUID. It adds items by integer id, or by name together with a BelraVexTemplate
 * and two flags, looks one up by id, and removes one, one by id, or all.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;


    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("8D3FEECC-4FB7-46C8-8027-FE2EE3DD6C6D")]
    public class BelraVexInterfacesClass : _BelraVexInterfaces, BelraVexInterfaces
    {
        // virtual methods
        [DispId(1610809356)]
        public virtual extern void AddObject([In] int id);
        [DispId(1610809357)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexInterface Add([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] [MarshalAs(UnmanagedType.Interface)] BelraVexTemplate deviceTemplate, [In] bool reverseDirections, [In] bool removeBrackets);
        [DispId(1610809358)]
        public virtual extern void Remove([In] [MarshalAs(UnmanagedType.Struct)] object element);
        [DispId(1610809359)]
        public virtual extern void RemoveById([In] int id);
        [DispId(1610809360)]
        public virtual extern void RemoveAll();
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexInterface get_itemById([In] int id);
    }
}
