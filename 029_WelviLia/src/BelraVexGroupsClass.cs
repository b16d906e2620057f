/*
 * Declares a COM-imported collection class whose extern members are carried out by the COM object;
 * it only adds an item by integer id and looks one up by id as a BelraVexGroup interface.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;


    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("7246B874-B708-48CA-A7D7-CE39D61170DC")]
    public class BelraVexGroupsClass : _BelraVexGroups, BelraVexGroups
    {
        // virtual methods
        [DispId(1610809355)]
        public virtual extern void AddObject([In] int id);
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexGroup get_itemById([In] int id);
    }
}
