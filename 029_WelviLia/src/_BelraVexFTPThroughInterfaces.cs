/*
 * Declares COM-imported dual interfaces through which managed code drives an external component.
 * One interface moves file contents by index, sequentially or at an offset, in blocking and async
 * forms. Three others read and write indexed field and property values on folder, group and
 * interface objects. The collection interfaces look up, add and remove those objects by int id,
 * and the interface object in turn creates network variable objects. None of these types has a
 * body: the runtime forwards each call to the COM object, and a failing HRESULT from the component
 * surfaces to the caller as an exception.
 */
namespace WelviLia
{
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// File transfer operations on a COM object, each addressed by an int file index. The interface
    /// has no InterfaceTypeAttribute, so it is treated as dual. Early-bound calls therefore use
    /// vtable slots in declaration order, and the members must not be reordered, inserted or
    /// removed unless the component's layout changes the same way. Late-bound callers go by the
    /// DispIds instead.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("8E9516FE-118E-4B3E-82A0-D8D001E758B8")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface _BelraVexFTP
    {
        
        /// <summary>
        /// Returns four values for the file at fileIndex through In/Out refs: a type code, a size,
        /// and two strings named for hex and ASCII forms. Because C# ref needs definite assignment,
        /// each variable must be initialised before the call. Whatever is passed in is overwritten
        /// by what the component returns.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809360)]
        void FileInfos([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int fileType, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int fileSize, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string fileInfoHEXA, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] ref string fileInfoASCII);
        
        /// <summary>
        /// Blocking read of the file at fileIndex into data, a VARIANT passed both ways, so the
        /// caller's variable is replaced by the result. lengthRead comes back with the count the
        /// component reports. The FTP members are numbered consecutively in declaration order:
        /// FileInfos is 1610809360 and this is 1610809361.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809361)]
        void SequentialReadToData([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthRead, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object data);
        
        /// <summary>
        /// Takes only fileIndex, with no lengthRead or data parameter. This call itself therefore
        /// hands back neither bytes nor a count.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809362)]
        void AsyncSequentialReadToData([System.Runtime.InteropServices.In()] int fileIndex);
        
        /// <summary>
        /// Blocking read of the file at fileIndex into the disk file named by fileName, which is
        /// passed in only as a BSTR. The only value returned is the count in lengthRead.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809363)]
        void SequentialReadToDiskFile([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthRead, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// Async form of SequentialReadToDiskFile, without the lengthRead ref, so no count is
        /// returned by this call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809364)]
        void AsyncSequentialReadToDiskFile([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// Blocking write of data to the file at fileIndex. Unlike RandomWriteFromData, data is
        /// passed by ref with In and Out, so the component may replace the caller's variable on
        /// return. lengthWrite returns the count the component reports.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809365)]
        void SequentialWriteFromData([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthWrite, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object data);
        
        /// <summary>
        /// Keeps data as an In/Out ref like the blocking write but drops lengthWrite, so no count
        /// comes back from this call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809366)]
        void AsyncSequentialWriteFromData([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object data);
        
        /// <summary>
        /// Blocking write to the file at fileIndex from the disk file named by fileName. fileName
        /// is in-only, and only lengthWrite is returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809367)]
        void SequentialWriteFromDiskFile([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthWrite, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// Async form of SequentialWriteFromDiskFile with no count parameter. Its DispId,
        /// 1610809368, is the next in the consecutive FTP sequence.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809368)]
        void AsyncSequentialWriteFromDiskFile([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// The only member of the random-access group that takes a fileIndex, paired with an
        /// eBelraVexFileRandomAccess mode. The Random read and write members after it take an
        /// offset and length but no index, so they cannot name a file themselves.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809369)]
        void RandomOpen([System.Runtime.InteropServices.In()] int fileIndex, [System.Runtime.InteropServices.In()] WelviLia.eBelraVexFileRandomAccess accessMode);
        
        /// <summary>
        /// Takes no index, like the other Random members, and closes the random-access session that
        /// RandomOpen starts. The single flag's name says whether pending changes are discarded.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809370)]
        void RandomClose([System.Runtime.InteropServices.In()] bool cancelChanges);
        
        /// <summary>
        /// Blocking read of length units starting at offset into data, an In/Out VARIANT.
        /// lengthRead returns the count the component reports. Offset and length are 32-bit ints,
        /// so no position past 2,147,483,647 can be expressed through this signature.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809371)]
        void RandomReadToData([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthRead, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] ref object data);
        
        /// <summary>
        /// Async form of RandomReadToData with only offset and length, so neither data nor a count
        /// is returned by this call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809372)]
        void AsyncRandomReadToData([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length);
        
        /// <summary>
        /// Blocking read of the range starting at offset with length into the disk file named by
        /// fileName. The count comes back in lengthRead.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809373)]
        void RandomReadToDiskFile([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthRead, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// Async form of RandomReadToDiskFile, taking the same offset, length and fileName but
        /// returning nothing.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809374)]
        void AsyncRandomReadToDiskFile([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// Blocking write of data into the range at offset and length. Here data is passed by
        /// value, in only, so unlike SequentialWriteFromData the caller's variable is never
        /// replaced. lengthWrite returns the count the component reports.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809375)]
        void RandomWriteFromData([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthWrite, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object data);
        
        /// <summary>
        /// Async form of RandomWriteFromData, with data passed by value and no count returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809376)]
        void AsyncRandomWriteFromData([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object data);
        
        /// <summary>
        /// Blocking write into the range at offset and length from the disk file named by fileName.
        /// The count comes back in lengthWrite.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809377)]
        void RandomWriteFromDiskFile([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.Out()] ref int lengthWrite, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
        
        /// <summary>
        /// Async form of RandomWriteFromDiskFile. Its DispId, 1610809378, ends the consecutive run
        /// that starts at FileInfos.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809378)]
        void AsyncRandomWriteFromDiskFile([System.Runtime.InteropServices.In()] int offset, [System.Runtime.InteropServices.In()] int length, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string fileName);
    }
    
    /// <summary>
    /// Accessors for a folder object. They are indexed COM properties exposed as get_/set_ method
    /// pairs marked SpecialName, because C# cannot declare named properties that take arguments. A
    /// getter and setter that share a DispId form one COM property (propget and propput), so the
    /// two DispIds in a pair must stay equal.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("8423D6EE-007D-4A6E-A321-030BADC2996B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface _BelraVexFolder
    {
        
        /// <summary>
        /// Read-only, since there is no set_fieldType. Returns a VBA.VbVarType code for the field
        /// at Index.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027084)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        VBA.VbVarType get_fieldType([System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Getter of the fieldValue property at DispId 1745027083. The value arrives as a VARIANT
        /// unwrapped to object, so the caller must cast it to the expected type.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027083)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_fieldValue([System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Setter half of fieldValue. Index selects the field and p1, the last parameter as COM
        /// property-put requires, carries the new value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027083)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_fieldValue([System.Runtime.InteropServices.In()] int Index, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Getter at DispId 1745027082. field is a VARIANT rather than an int Index, so its
        /// accepted type is set by the component, not by this signature.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027082)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_directDBfield([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
        
        /// <summary>
        /// Setter half of directDBfield. field selects the target and p1 is the value written.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027082)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_directDBfield([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Getter at DispId 1745027081, keyed by a VARIANT field like get_directDBfield.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027081)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_propertyValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
        
        /// <summary>
        /// Setter half of propertyValue. p1 is the value stored under field.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027081)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_propertyValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Takes no argument, so it acts on the folder object itself. DispId 1610809367 is also
        /// used by _BelraVexFTP.SequentialWriteFromDiskFile, which causes no clash because DispIds
        /// are scoped to their interface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809367)]
        void Remove();
    }
    
    /// <summary>
    /// Collection of folder objects keyed by int id. Items are returned as BelraVexFolder interface
    /// pointers, which the runtime wraps in managed objects.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("338C1758-EC97-4A54-8DFF-B76441F21C9F")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface _BelraVexFolders
    {
        
        /// <summary>
        /// Takes only an id and returns nothing. Add, by contrast, takes a name and returns the new
        /// folder.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809356)]
        void AddObject([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// Read-only indexed lookup by id. DispId 1745027073 is the same in all three collection
        /// interfaces here, while their method DispIds come from a separate range.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027073)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        WelviLia.BelraVexFolder get_itemById([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// Creates a folder from Name and returns it as a BelraVexFolder.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809357)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        WelviLia.BelraVexFolder Add([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// element is a VARIANT, so which kinds of value identify a folder is decided by the
        /// component. RemoveById is the int-only form.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809358)]
        void Remove([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
        
        /// <summary>
        /// Removes by int id. DispIds for AddObject, Add, Remove, RemoveById and RemoveAll run
        /// 1610809356 to 1610809360 in declaration order.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809359)]
        void RemoveById([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// No argument, so it empties the whole collection in one call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809360)]
        void RemoveAll();
    }
    
    /// <summary>
    /// The member layout mirrors _BelraVexFolder's field and property accessors, but the DispIds
    /// differ, so neither interface's numbers can be copied to the other.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("52644080-F896-4E7A-8A11-C230AE8A8E2B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface _BelraVexGroup
    {
        
        /// <summary>
        /// Read-only: no setter is declared, unlike the other three properties in this interface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027082)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        VBA.VbVarType get_fieldType([System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Getter of fieldValue. It shares DispId 1745027081 with set_fieldValue, and that equality
        /// is what makes them one COM property.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027081)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_fieldValue([System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Setter half of fieldValue. p1 is the new value for the field at Index.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027081)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_fieldValue([System.Runtime.InteropServices.In()] int Index, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Getter keyed by a VARIANT field, sharing its DispId with set_directDBfield.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027080)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_directDBfield([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
        
        /// <summary>
        /// Setter half of directDBfield. p1 is written under field.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027080)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_directDBfield([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
        
        /// <summary>
        /// Getter of propertyValue, keyed by a VARIANT field.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027079)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
        object get_propertyValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
        
        /// <summary>
        /// Setter half of propertyValue, which is the last member of this interface. Unlike
        /// _BelraVexFolder, this interface declares no Remove.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027079)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_propertyValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
    }
    
    /// <summary>
    /// A smaller collection than the folder and interface collections: it has only AddObject and
    /// lookup by id. Through this interface, groups can neither be created by name nor removed.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("25EF8F4E-4640-4467-9C9B-A4EF5B73442E")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface _BelraVexGroups
    {
        
        /// <summary>
        /// DispId 1610809355 is one lower than AddObject's 1610809356 in _BelraVexFolders and
        /// _BelraVexInterfaces, so these numbers cannot be copied from one interface to another.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809355)]
        void AddObject([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// Returns the group with the given id as a BelraVexGroup interface pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027073)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        WelviLia.BelraVexGroup get_itemById([System.Runtime.InteropServices.In()] int id);
    }

	/// <summary>
	/// Interface object with the same accessor layout as _BelraVexFolder, numbered from 1745027089
	/// down to 1745027086. It also has members that remove or create the network variable objects
	/// attached to it.
	/// </summary>
	[System.Runtime.InteropServices.ComImportAttribute()]
	[System.Runtime.InteropServices.GuidAttribute("F65A0061-A34B-4C99-98FF-DEBCC7C2C885")]
	[System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
	public interface _BelraVexInterface
	{
		
		/// <summary>
		/// Read-only field type code, with no setter.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027089)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		VBA.VbVarType get_fieldType([System.Runtime.InteropServices.In()] int Index);
		
		/// <summary>
		/// Getter half of fieldValue at DispId 1745027088. The VARIANT result must be cast by the
		/// caller.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027088)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
		object get_fieldValue([System.Runtime.InteropServices.In()] int Index);
		
		/// <summary>
		/// Setter half of fieldValue. p1 is the new value for the field at Index.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027088)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		void set_fieldValue([System.Runtime.InteropServices.In()] int Index, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
		
		/// <summary>
		/// Getter at DispId 1745027087, keyed by a VARIANT field.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027087)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
		object get_directDBfield([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
		
		/// <summary>
		/// Setter half of directDBfield. p1 is written under field.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027087)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		void set_directDBfield([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
		
		/// <summary>
		/// Getter at DispId 1745027086, keyed by a VARIANT field.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027086)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)]
		object get_propertyValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field);
		
		/// <summary>
		/// Setter half of propertyValue. p1 is stored under field.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1745027086)]
		[System.Runtime.CompilerServices.SpecialNameAttribute()]
		void set_propertyValue([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object field, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object p1);
		
		/// <summary>
		/// Takes no argument, so it acts on this interface object itself, at DispId 1610809372.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1610809372)]
		void Remove();
		
		/// <summary>
		/// A single bool sets the scope of the removal, as its name says. No argument names
		/// particular variables.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1610809373)]
		void RemoveNetworkVariables([System.Runtime.InteropServices.In()] bool allNvs);
		
		/// <summary>
		/// Creates a network variable called Name, taking another BelraVexNetworkVariable as its
		/// source interface pointer. It also takes an eBelraVexPollStatusNv value and a flag for
		/// the opposite direction, and returns the new variable.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1610809374)]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		WelviLia.BelraVexNetworkVariable AddNetworkVariableFromSource([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] WelviLia.BelraVexNetworkVariable source, [System.Runtime.InteropServices.In()] WelviLia.eBelraVexPollStatusNv polledStatus, [System.Runtime.InteropServices.In()] bool oppositeDirection);
		
		/// <summary>
		/// Creates a network variable from a single BSTR. The string's format is interpreted by the
		/// component, since this signature gives it no structure.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		[System.Runtime.InteropServices.DispIdAttribute(1610809375)]
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		WelviLia.BelraVexNetworkVariable AddNetworkVariableFromString([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string source);
	}
    
    /// <summary>
    /// Collection of interface objects keyed by int id. Its members and DispIds match
    /// _BelraVexFolders one for one, from AddObject at 1610809356 to RemoveAll at 1610809360. Only
    /// Add's parameters and the item type differ.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("50BB4F72-5A88-45FB-82DB-E1555C19F0FB")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public interface _BelraVexInterfaces
    {
        
        /// <summary>
        /// Takes only an id and returns nothing, unlike Add, which builds and returns an item.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809356)]
        void AddObject([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// Returns the interface object with the given id as a BelraVexInterface.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1745027073)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        WelviLia.BelraVexInterface get_itemById([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// Creates an interface object named Name from a BelraVexTemplate passed as an interface
        /// pointer. Two flags, named for reversing directions and removing brackets, are forwarded
        /// unchanged, and the new object is returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809357)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        WelviLia.BelraVexInterface Add([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] WelviLia.BelraVexTemplate deviceTemplate, [System.Runtime.InteropServices.In()] bool reverseDirections, [System.Runtime.InteropServices.In()] bool removeBrackets);
        
        /// <summary>
        /// element is a VARIANT, so its accepted type is set by the component. RemoveById is the
        /// int-only form.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809358)]
        void Remove([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object element);
        
        /// <summary>
        /// Removes the interface object with the given id.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809359)]
        void RemoveById([System.Runtime.InteropServices.In()] int id);
        
        /// <summary>
        /// No argument, so it clears the whole collection at once.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(1610809360)]
        void RemoveAll();
    }
}
