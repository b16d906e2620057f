/*
 * Declares the managed view of a COM interface so .NET code can call an unmanaged server object.
 * No method here has a body; the runtime routes each call to the native object behind the Guid.
 * Getter and setter pairs such as get_fieldValue and set_fieldValue share one DispId, so each pair
 * is the read half and the write half of one indexed COM property. Strings cross the boundary as
 * BSTR and object parameters as VARIANT.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using MarshalAsAttribute = System.Runtime.InteropServices.MarshalAsAttribute;

namespace WelviLia
{
    /// <summary>
    /// Member order here fixes the vtable slot each call uses, so inserting, removing or reordering
    /// methods would send calls to the wrong native entry.
    /// </summary>
    [ComImport]
    [Guid("153AA8D3-52A6-4BFC-A2FC-F8D2CE0568D8")]
    [TypeLibType((short)4304)]
    public interface _BelraVexObjectsServer
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809486)]
        void Free();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027155)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_fieldName([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027154)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_fieldValue([In] int Index);

        /// <summary>
        /// This setter shares its DispId with get_fieldValue, and p1 is the new value written at
        /// Index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027154)]
        void set_fieldValue([In] int Index, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027153)]
        VBA.VbVarType get_fieldType([In] int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027152)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object get_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027152)]
        void set_propertyValue([In] [MarshalAs(UnmanagedType.Struct)] object field, [In] [MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809487)]
        void CloseAll();

        /// <summary>
        /// evt selects the event and p1 turns its subscription on or off; get_eventSubscribed reads
        /// the same property back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027148)]
        void set_eventSubscribed([In] eBelraVexEvents evt, [In] bool p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027148)]
        bool get_eventSubscribed([In] eBelraVexEvents evt);

        /// <summary>
        /// Only a setter is declared for this property, so subscription by filterPid can be changed
        /// but not read through this interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027147)]
        void set_servicePinSubscribed([In] [MarshalAs(UnmanagedType.BStr)] string filterPid, [In] bool p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809488)]
        void DisableAllEvents();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809489)]
        void SetApplication([In] [MarshalAs(UnmanagedType.BStr)] string applicationKey, [In] eBelraVexTypeApplication applicationType);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809490)]
        void SetCustomerIdentifier([In] [MarshalAs(UnmanagedType.BStr)] string identifier);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1745027144)]
        bool get_clientIsConnected([In] [MarshalAs(UnmanagedType.BStr)] string identifier);

        /// <summary>
        /// Both identifier and allClients go to the server, and the server returns a bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809491)]
        bool DisconnectClient([In] [MarshalAs(UnmanagedType.BStr)] string identifier, [In] bool allClients);
    }
}
