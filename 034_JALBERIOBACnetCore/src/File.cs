/*
 * Describes a file object as a BACnetObject subclass with eight property holders for type, flags,
 * size, modification date, archive and read-only state, access method and record count. Each
 * starts null and sits behind a virtual get/set pair with no checks, so nothing here keeps
 * FileSize and RecordCount consistent.
 */
using System;

namespace JALBERIO.BACnet.Core
{
	[Serializable()]
	public class File : BACnetObject
	{
        //# Codegen 1.00: Below is user modifiable section.
		///
		/// BACnetProperty Class
		///
		private FileType _FileType;
		private FileIdFlags _FileIdFlags;
		private FileSize _FileSize;
		private ModificationDate _ModificationDate;
		private Archive _Archive;
		private ReadOnly _ReadOnly;
		private FileAccessMethod _FileAccessMethod;
		private RecordCount _RecordCount;

		public virtual FileType FileType { get { return _FileType; } set { _FileType = value; } }
		public virtual FileIdFlags FileIdFlags { get { return _FileIdFlags; } set { _FileIdFlags = value; } }
		public virtual FileSize FileSize { get { return _FileSize; } set { _FileSize = value; } }
		public virtual ModificationDate ModificationDate { get { return _ModificationDate; } set { _ModificationDate = value; } }
		public virtual Archive Archive { get { return _Archive; } set { _Archive = value; } }
		/// <summary>
		/// Its type is the ReadOnly property class from ReadOnly.cs; only lowercase readonly is a
		/// C# keyword.
		/// </summary>
		public virtual ReadOnly ReadOnly { get { return _ReadOnly; } set { _ReadOnly = value; } }
		public virtual FileAccessMethod FileAccessMethod { get { return _FileAccessMethod; } set { _FileAccessMethod = value; } }
		public virtual RecordCount RecordCount { get { return _RecordCount; } set { _RecordCount = value; } }
        //# Codegen: End of user modifiable section.
	}
}
