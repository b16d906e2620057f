/*
 * Holds a device file system's version, total size and application identifier, plus a list of
 * per-file type and size entries filled by AddFile. Callers build it with the header values, then
 * call AddFile once per file. SupportedFileType turns the entries into type and size-text pairs,
 * which is how GetFileSize in the upload procedure finds a file's size by type.
 */
using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Client
{
    internal class JalberioFileSystemInfo:IJalberioFileSystemInfo
    {
        /// <summary>
        /// An immutable pair of a file type and its size, private so that only AddFile creates
        /// entries.
        /// </summary>
        private class JalberioFileDescriptorInfo
        {
            private eJalberioFileTypeID _FileID;
            private uint _FileSize;

            public JalberioFileDescriptorInfo(eJalberioFileTypeID FileID, uint FileSize)
            {
                _FileID = FileID;
                _FileSize = FileSize;
            }

            public eJalberioFileTypeID FileID
            {
                get
                {
                    return _FileID;
                }
            }

            public uint FileSize
            {
                get
                {
                    return _FileSize;
                }
            }
        }

        private byte _FileSystemVersion;
        private List<JalberioFileDescriptorInfo> _FileDescriptors;
        private uint _FileSystemSize;
        private byte[] _ApplicationID;

        public JalberioFileSystemInfo(byte FileSystemVersion, uint FileSystemSize, byte[] ApplicationID)
        {
            _FileSystemVersion = FileSystemVersion;
            _FileSystemSize = FileSystemSize;
            
            _ApplicationID = ApplicationID;
            _FileDescriptors = new List<JalberioFileDescriptorInfo>();
        }

        /// <summary>
        /// Entries are appended in call order and duplicates of a type are kept, so a lookup that
        /// stops at the first match sees the earliest one.
        /// </summary>
        public void AddFile(eJalberioFileTypeID FileID, uint FileSize)
        {
            _FileDescriptors.Add(new JalberioFileDescriptorInfo(FileID, FileSize));
        }

        #region IJalberioFileSystemInfo Members

        public byte FileSystemVersion
        {
            get
            {
                return _FileSystemVersion;
            }
        }

        public uint FileSystemSize
        {
            get
            {
                return _FileSystemSize;
            }
        }

        /// <summary>
        /// Builds a new list on every read, so callers can change it without touching the stored
        /// entries. Sizes are given as decimal text, so 4096 becomes "4096".
        /// </summary>
        public List<KeyValuePair<eJalberioFileTypeID, string>> SupportedFileType
        {
            get
            {
                List<KeyValuePair<eJalberioFileTypeID, string>> list = new List<KeyValuePair<eJalberioFileTypeID, string>>();
                KeyValuePair<eJalberioFileTypeID, string> pair;
                for (int i = 0; i < _FileDescriptors.Count; i++)
                {
                    pair = new KeyValuePair<eJalberioFileTypeID, string>(_FileDescriptors[i].FileID, _FileDescriptors[i].FileSize.ToString());
                    list.Add(pair);
                }
                return list;
            }
        }

        #endregion

    }
}
