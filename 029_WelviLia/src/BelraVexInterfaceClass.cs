/*
 * Declares a COM-imported class whose extern members are carried out by the COM object behind the
 * class GUID. It has the same VARIANT field and property accessors as the other item classes, with
 * each get/set pair sharing one DispId. It also removes the item itself and removes its network
 * variables. It creates a network variable either from another one or from a string.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using VBA;


    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("46CA7DD6-6CA0-485B-8789-C8D6F4F797CF")]
    public class BelraVexInterfaceClass : _BelraVexInterface, BelraVexInterface
    {
        // virtual methods
        [DispId(1745027089)]
        public virtual extern VbVarType get_fieldType([In] int Index);
        [DispId(1745027088)]
        public virtual extern void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027087)]
        public virtual extern void set_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027086)]
        public virtual extern void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);
        [DispId(1745027088)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue([In] int Index);
        [DispId(1745027087)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In] [MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(1745027086)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);
        [DispId(1610809372)]
        public virtual extern void Remove();
        /// <summary>
        /// allNvs goes straight to the COM side as a bool; which variables are dropped when it is
        /// false is decided there.
        /// </summary>
        [DispId(1610809373)]
        public virtual extern void RemoveNetworkVariables([In] bool allNvs);
        /// <summary>
        /// Returns the new variable as an interface pointer; the source variable, polledStatus and
        /// oppositeDirection are all passed through unchanged.
        /// </summary>
        [DispId(1610809374)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexNetworkVariable AddNetworkVariableFromSource([In] [MarshalAs(UnmanagedType.BStr)] string Name, [In] [MarshalAs(UnmanagedType.Interface)] BelraVexNetworkVariable source, [In] eBelraVexPollStatusNv polledStatus, [In] bool oppositeDirection);
        [DispId(1610809375)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexNetworkVariable AddNetworkVariableFromString([In] [MarshalAs(UnmanagedType.BStr)] string source);
    }
}
