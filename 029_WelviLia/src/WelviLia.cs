/*
 * Declares runtime-callable wrappers so managed code can create and call COM classes for
 * messaging, address entries, aliases, channels and configurations. Each class has ComImport and a
 * class GUID, so constructing one with new asks COM to activate that coclass. Each extern method
 * marked InternalCall has no managed body; the runtime routes the call to the matching member of
 * the COM interface the class implements. Collection classes hand out item interfaces through
 * get_itemById, and item classes expose indexed field, database-field and property accessors. The
 * marshaling attributes fix the wire form: strings travel as BSTRs, objects as VARIANTs and
 * interface returns as COM interface pointers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using VBA;

namespace WelviLia
{
    /// <summary>
    /// Runtime-callable wrapper for the BelraVexDirectMessagingClass COM class
    /// </summary>
    [ComImport]
    [Guid("E4969ED5-9EEE-4030-BFF7-1B65808D03C6")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexDirectMessagingClass : _BelraVexDirectMessaging, BelraVexDirectMessaging
    {
        /// <summary>
        /// The wrapper keeps no managed state, so the effect of this and the other SetAs calls
        /// lives only inside the COM object this instance wraps.
        /// </summary>
        [DispId(1610809352)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAsBroadcast(int subnetId);

        /// <summary>
        /// Under COM interop a bool parameter with no MarshalAs is passed as a VARIANT_BOOL, so
        /// true arrives as -1 and false as 0.
        /// </summary>
        [DispId(1610809353)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAsGroup(int groupId, bool isHuge, int member, int size);

        /// <summary>
        /// Takes a single int and passes it through unchanged; no range check happens on the
        /// managed side.
        /// </summary>
        [DispId(1610809354)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAsImplicit(int tag);

        /// <summary>
        /// Takes no arguments, so anything it changes depends only on state already held by the COM
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809355)]
        public virtual extern void SetAsLocal();

        /// <summary>
        /// The string is converted to a BSTR for the call and freed by the marshaler afterwards. A
        /// null string arrives as a null BSTR.
        /// </summary>
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAsNeuronId([In, MarshalAs(UnmanagedType.BStr)] string neuronId);

        /// <summary>
        /// Passes both ints by value in the order given; swapping subnetId and nodeId would not be
        /// caught by the compiler.
        /// </summary>
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAsSubnetNode(int subnetId, int nodeId);

        /// <summary>
        /// Without PreserveSig, a failing HRESULT from the COM side becomes a COMException, and the
        /// eBelraVexDrvErr value is the method's return value. Because rCode, rLength and rData are
        /// In/Out refs, the caller's current values are sent and then overwritten on return. The
        /// data argument is marshaled as a VARIANT: a byte[] of length 3, for example, becomes a
        /// one-dimensional SAFEARRAY of unsigned bytes with 3 elements. A null rData goes out as an
        /// empty VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809358)]
        public virtual extern eBelraVexDrvErr SendMessageAndWait(
            [In] bool toRouterFar, 
            [In] eBelraVexLontalkService service, 
            [In] int code, 
            [In, MarshalAs(UnmanagedType.Struct)] object data, 
            [In, Out] ref int rCode, 
            [In, Out] ref int rLength, 
            [In, Out, MarshalAs(UnmanagedType.Struct)] ref object rData);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexAddressEntriesClass COM class
    /// </summary>
    [ComImport]
    [Guid("E63C7726-104A-4E43-B240-731951352EA4")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexAddressEntriesClass : _BelraVexAddressEntries, BelraVexAddressEntries
    {
        /// <summary>
        /// The returned interface pointer is wrapped in a runtime-callable wrapper typed as
        /// BelraVexAddressEntry, so the caller can use it directly without casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexAddressEntry get_itemById(int id);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexAddressEntryClass COM class
    /// </summary>
    [ComImport]
    [Guid("699FDAF6-8E45-4CE1-B967-3FC01F40E032")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexAddressEntryClass : _BelraVexAddressEntry, BelraVexAddressEntry
    {
        /// <summary>
        /// Returns a VBA VbVarType for the field at Index, which lets a caller check the kind of
        /// VARIANT get_fieldValue will hand back before using it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027091)]
        public virtual extern VbVarType get_fieldType(int Index);

        /// <summary>
        /// get_fieldValue and set_fieldValue share one DispId because they are the get and put
        /// accessors of a single indexed COM property. C# sees them as two methods because the
        /// property takes an Index argument.
        /// </summary>
        [DispId(1745027090)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue(int Index);

        /// <summary>
        /// p1 is the new value, marshaled as a VARIANT, so its managed type decides the VARIANT
        /// type the COM side receives.
        /// </summary>
        [DispId(1745027090)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_fieldValue(int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// The field key is a VARIANT, so the signature does not fix whether it is a string, a
        /// number or something else; the COM object interprets it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027089)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);

        /// <summary>
        /// Same DispId as get_directDBfield: this is the put accessor of that keyed property, with
        /// p1 as the value stored under field.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027089)]
        public virtual extern void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// Another keyed property pair sharing one DispId; both the key and the returned value
        /// travel as VARIANTs.
        /// </summary>
        [DispId(1745027088)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027088)]
        public virtual extern void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexAliasClass COM class
    /// </summary>
    [ComImport]
    [Guid("A39725E5-DECB-462E-9C6C-E7566F49D7EF")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexAliasClass : _BelraVexAlias, BelraVexAlias
    {
        /// <summary>
        /// Same member layout as BelraVexAddressEntryClass, but with its own DispIds. Each
        /// wrapper's DispId values must match its own interface and cannot be copied between
        /// classes.
        /// </summary>
        [DispId(1745027086)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern VbVarType get_fieldType(int Index);

        /// <summary>
        /// Get accessor of the indexed fieldValue property; it shares its DispId with
        /// set_fieldValue below.
        /// </summary>
        [DispId(1745027085)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue(int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027085)]
        public virtual extern void set_fieldValue(int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// Get accessor of the keyed directDBfield property, with the key passed as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027084)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027084)]
        public virtual extern void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// Get accessor of propertyValue; its DispId is shared with set_propertyValue.
        /// </summary>
        [DispId(1745027083)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);

        [DispId(1745027083)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexAliasesClass COM class
    /// </summary>
    [ComImport]
    [Guid("F8D89721-8E4D-40F0-B9E8-1FEC9377052C")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexAliasesClass : _BelraVexAliases, BelraVexAliases
    {
        /// <summary>
        /// The id is passed as a plain int and nothing is returned, so the caller gets no object
        /// back from this call.
        /// </summary>
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddObject(int id);

        /// <summary>
        /// Returns the alias for id as a COM interface wrapped for managed use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexAlias get_itemById(int id);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexChannelClass COM class
    /// </summary>
    [ComImport]
    [Guid("C484BFF5-DE20-4273-AB3D-714BD66E82FF")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexChannelClass : _BelraVexChannel, BelraVexChannel
    {
        /// <summary>
        /// The field, database-field and property accessors repeat the pattern of the other item
        /// wrappers with this interface's own DispIds.
        /// </summary>
        [DispId(1745027099)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern VbVarType get_fieldType(int Index);

        [DispId(1745027098)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern object get_fieldValue(int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027098)]
        public virtual extern void set_fieldValue(int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027097)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);

        [DispId(1745027097)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        [DispId(1745027096)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027096)]
        public virtual extern void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        /// <summary>
        /// Takes no argument, so the COM object acts on the channel it represents.
        /// </summary>
        [DispId(1610809382)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Remove();

        /// <summary>
        /// The subnet is passed as a COM interface pointer.
        /// </summary>
        [DispId(1610809383)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddDefaultSubnet([In, MarshalAs(UnmanagedType.Interface)] BelraVexSubnet subnet);

        /// <summary>
        /// Mirrors AddDefaultSubnet and takes the same kind of interface argument.
        /// </summary>
        [DispId(1610809384)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void RemoveDefaultSubnet([In, MarshalAs(UnmanagedType.Interface)] BelraVexSubnet subnet);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexChannelsClass COM class
    /// </summary>
    [ComImport]
    [Guid("0DFD73AF-8A23-40E1-B46C-3AD34FBC4614")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexChannelsClass : _BelraVexChannels, BelraVexChannels
    {
        /// <summary>
        /// AddObject uses a different DispId here than on BelraVexAliasesClass, so each
        /// collection's attributes must stay with its own interface.
        /// </summary>
        [DispId(1610809356)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddObject(int id);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027073)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexChannel get_itemById(int id);

        /// <summary>
        /// Creates a channel and returns its interface. defaultSubnet is passed as an int id here,
        /// whereas BelraVexChannel.AddDefaultSubnet takes a subnet object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1610809357)]
        public virtual extern BelraVexChannel Add([In, MarshalAs(UnmanagedType.BStr)] string Name, int transceiver_std_id, int defaultSubnet);

        /// <summary>
        /// The element is a VARIANT, so its type is not fixed by the signature; RemoveById below
        /// takes an int id instead.
        /// </summary>
        [DispId(1610809358)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Remove([In, MarshalAs(UnmanagedType.Struct)] object element);

        /// <summary>
        /// Takes the id as a plain int with no managed-side validation.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809359)]
        public virtual extern void RemoveById(int id);

        /// <summary>
        /// Takes no arguments, so its effect depends only on the collection the COM object holds.
        /// </summary>
        [DispId(1610809360)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void RemoveAll();
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexConfigurationClass COM class
    /// </summary>
    [ComImport]
    [Guid("FC4A7850-3F05-47C0-93E4-C10DC9BE37B7")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexConfigurationClass : _BelraVexConfiguration, BelraVexConfiguration
    {
        /// <summary>
        /// Field, database-field and property accessors for a configuration item, following the
        /// same get and put pairing as the other item wrappers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027111)]
        public virtual extern VbVarType get_fieldType(int Index);

        [DispId(1745027110)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_fieldValue(int Index);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027110)]
        public virtual extern void set_fieldValue(int Index, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        [DispId(1745027109)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field);

        [DispId(1745027109)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_directDBfield([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027108)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1745027108)]
        public virtual extern void set_propertyValue([In, MarshalAs(UnmanagedType.Struct)] object field, [In, MarshalAs(UnmanagedType.Struct)] object p1);
    }

    /// <summary>
    /// Runtime-callable wrapper for the BelraVexConfigurationsClass COM class
    /// </summary>
    [ComImport]
    [Guid("FD4AD6D9-10AE-444B-BD8D-1CF22D1B67BD")]
    [ClassInterface(ClassInterfaceType.None)]
    public class BelraVexConfigurationsClass : _BelraVexConfigurations, BelraVexConfigurations
    {
        /// <summary>
        /// Takes an int id and returns nothing.
        /// </summary>
        [DispId(1610809357)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddObject(int id);

        /// <summary>
        /// This get_itemById uses a different DispId than the other collections' get_itemById, and
        /// it must match this interface.
        /// </summary>
        [DispId(1745027074)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern BelraVexConfiguration get_itemById(int id);
    }

}
