/*
 * Declares a COM-imported class whose extern methods have no managed body: each call is carried
 * out by the COM object behind the class GUID, and the DispId on each member identifies it to
 * dispatch callers. Files are chosen by an integer index and moved either sequentially, as a whole
 * file to or from a VARIANT or a disk path, or by offset and length after a random open. Each
 * transfer has a blocking form that returns the byte count through a ref parameter. Each also has
 * an Async form with no ref or out parameter.
 */
namespace WelviLia
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;


    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so callers reach these
    /// members through the two implemented interfaces rather than through the class type itself.
    /// </summary>
    [ComImport()]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("52B1E5E3-5A45-498E-A312-96607A75D20F")]
    public class BelraVexFTPClass : _BelraVexFTP, BelraVexFTP
    {
        // virtual methods
        [DispId(1610809360)]
        public virtual extern void FileInfos([In] int fileIndex, [Out] [In] ref int fileType, [Out] [In] ref int fileSize, [Out] [In] [MarshalAs(UnmanagedType.BStr)] ref string fileInfoHEXA, [Out] [In] [MarshalAs(UnmanagedType.BStr)] ref string fileInfoASCII);
        /// <summary>
        /// The data VARIANT is marshalled in and out by reference, so whatever the COM side puts in
        /// it replaces the caller's value, and lengthRead is written back the same way.
        /// </summary>
        [DispId(1610809361)]
        public virtual extern void SequentialReadToData([In] int fileIndex, [Out] [In] ref int lengthRead, [Out] [In] [MarshalAs(UnmanagedType.Struct)] ref object data);
        /// <summary>
        /// Takes only the file index; with no ref or out parameter, no part of the read's result
        /// comes back to the caller through this call.
        /// </summary>
        [DispId(1610809362)]
        public virtual extern void AsyncSequentialReadToData([In] int fileIndex);
        [DispId(1610809363)]
        public virtual extern void SequentialReadToDiskFile([In] int fileIndex, [Out] [In] ref int lengthRead, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(1610809364)]
        public virtual extern void AsyncSequentialReadToDiskFile([In] int fileIndex, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(1610809365)]
        public virtual extern void SequentialWriteFromData([In] int fileIndex, [Out] [In] ref int lengthWrite, [Out] [In] [MarshalAs(UnmanagedType.Struct)] ref object data);
        [DispId(1610809366)]
        public virtual extern void AsyncSequentialWriteFromData([In] int fileIndex, [Out] [In] [MarshalAs(UnmanagedType.Struct)] ref object data);
        [DispId(1610809367)]
        public virtual extern void SequentialWriteFromDiskFile([In] int fileIndex, [Out] [In] ref int lengthWrite, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(1610809368)]
        public virtual extern void AsyncSequentialWriteFromDiskFile([In] int fileIndex, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        /// <summary>
        /// The offset-based Random methods below take no file index, so the file they act on is the
        /// one opened here and held by the COM object until RandomClose.
        /// </summary>
        [DispId(1610809369)]
        public virtual extern void RandomOpen([In] int fileIndex, [In] eBelraVexFileRandomAccess accessMode);
        [DispId(1610809370)]
        public virtual extern void RandomClose([In] bool cancelChanges);
        [DispId(1610809371)]
        public virtual extern void RandomReadToData([In] int offset, [In] int length, [Out] [In] ref int lengthRead, [Out] [In] [MarshalAs(UnmanagedType.Struct)] ref object data);
        [DispId(1610809372)]
        public virtual extern void AsyncRandomReadToData([In] int offset, [In] int length);
        [DispId(1610809373)]
        public virtual extern void RandomReadToDiskFile([In] int offset, [In] int length, [Out] [In] ref int lengthRead, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(1610809374)]
        public virtual extern void AsyncRandomReadToDiskFile([In] int offset, [In] int length, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        /// <summary>
        /// Unlike SequentialWriteFromData, the data VARIANT here is passed by value, so the COM
        /// side cannot hand a changed value back through it.
        /// </summary>
        [DispId(1610809375)]
        public virtual extern void RandomWriteFromData([In] int offset, [In] int length, [Out] [In] ref int lengthWrite, [In] [MarshalAs(UnmanagedType.Struct)] object data);
        [DispId(1610809376)]
        public virtual extern void AsyncRandomWriteFromData([In] int offset, [In] int length, [In] [MarshalAs(UnmanagedType.Struct)] object data);
        [DispId(1610809377)]
        public virtual extern void RandomWriteFromDiskFile([In] int offset, [In] int length, [Out] [In] ref int lengthWrite, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(1610809378)]
        public virtual extern void AsyncRandomWriteFromDiskFile([In] int offset, [In] int length, [In] [MarshalAs(UnmanagedType.BStr)] string fileName);
    }
}
