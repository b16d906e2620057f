using System;
using System.Collections.Generic;
using System.Security.Cryptography;

namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler {
    class BindingTable : ICompilable {
        //============================================================
        // Protected constants
        //============================================================
        protected const int MAX_SIZE = 0x10000;   // 64K
        protected const int MAGIC_ID = 0xffff;

        //============================================================
        // Protected members
        //============================================================
        protected BindingHeader _header;
        protected List<BindingEntry> _entries;
        /// <summary>
        /// High byte of the id built by the hashing overload of _CalculateP2PTableID.
        /// </summary>
        protected byte _clientMac;


        //============================================================
        // Constructors
        //============================================================
        public BindingTable() {
            _header = new BindingHeader();
            _entries = new List<BindingEntry>();
        }
        public BindingTable(byte[] bytes) {
            _entries = new List<BindingEntry>();
            this.Decompile(bytes);
        }


        //============================================================
        // Properties
        //============================================================
        public BindingHeader Header {
            get { return _header; }
        }

        public List<BindingEntry> Entries {
            get { return _entries; }
        }

        public int Length {
            // Assumes the header count equals the number of entries; for example 3 entries give 8
            // + 96 = 104 bytes.
            get { return 8 + (_header.NumberOfElements * 32); }
        }


        //============================================================
        // Public methods
        //============================================================
        /// <summary>
        /// Adds a binding and updates the header
        /// </summary>
        /// <param name="bindingData"></param>
        public void AddEntry(IP2PBinding bindingData) {
            BindingEntry bEntry = new BindingEntry(bindingData);
            // Count and list change together, so Compile's loop over NumberOfElements stays within
            // the list.
            _header.NumberOfElements += 1;
            _entries.Add(bEntry);
        }

        /// <summary>
        /// Removes a binding and upates the header
        /// </summary>
        /// <param name="bindingData"></param>
        public void RemoveEntry(IP2PBinding bindingData) {
            BindingEntry tmp = null;
            // A temporary entry built from the binding is matched using the five identifiers in
            // BindingEntry.Equals. If several entries match, only the last one in the list is
            // removed.
            BindingEntry bind = new BindingEntry(bindingData);

            foreach (BindingEntry entry in _entries) {
                if (entry.Equals(bind)) {
                    tmp = entry;
                }
            }
            
            // With no match, the header and list stay as they were.
            if (tmp != null) {
                _header.NumberOfElements -= 1;
                _entries.Remove(tmp);
            }
        }

        internal int ClientMacAddress {
            get { return _clientMac; }
            // Convert.ToByte throws OverflowException for values outside 0 to 255.
            set { _clientMac = Convert.ToByte(value); }
        }

        internal bool CheckTableID() {
            if (_header.TableID == MAGIC_ID)
                return true;

            // An empty table computes 0, so it passes only with id 0 or 0xffff.
            if (_header.TableID != _CalculateP2PTableID())
                return false;

            return true;
        }

        internal void Clear() {
            // A fresh header resets the count and table id to 0 and the loop time to 3.
            _header = new BindingHeader();
            _entries.Clear();
        }

        internal void SetP2PDirection(IP2PBinding binding, eP2PDirection direction) {
            // Only the binding is changed; the entry's own fields follow at its next Compile,
            // which reads them again from the binding.
            BindingEntry entry = _FindEntry(binding);
            if (entry != null)
                entry.Binding.P2PDirection = direction;
        }

        internal void SetPriority(IP2PBinding binding, int priority) {
            BindingEntry entry = _FindEntry(binding);
            if (entry != null)
                entry.Binding.Priority = priority;
        }

        //============================================================
        // ICompilable methods
        //============================================================

        public byte[] Compile() {
            // Entries are written first, and the table id is computed before the header is
            // compiled, so the id stored in bytes 4 and 5 matches the entries just written.
            byte[] bytes = new byte[this.Length];

            // Compile bindings
            for (int i = 0; i < _header.NumberOfElements; i++) {
                int offset = 8 + (i * 32);  // 8 is header size; 32 is entry size
                _entries[i].Compile().CopyTo(bytes, offset);
            }

            // Update header with latest binding data
            _header.TableID = this._CalculateP2PTableID();

            // Compile header
            _header.Compile().CopyTo(bytes, 0);
            return bytes;
        }

        public bool Decompile(byte[] bytes) {
            _entries.Clear();

            try {
                // The first buffer is as large as the input, so the 8-byte copy fits whenever the
                // input does; input shorter than 8 bytes makes Array.Copy throw and false is
                // returned.
                byte[] tmpArray = new byte[bytes.Length];

                //============================================================
                // First decompile header
                //============================================================
                Array.Copy(bytes, 0, tmpArray, 0, 8);           // 8 for header length
                _header = new BindingHeader(tmpArray);

                //============================================================
                // Now decompile bindings
                //============================================================
                tmpArray = new byte[32];
                for (int i = 0; i < _header.NumberOfElements; i++) {
                    int offset = 8 + (i * 32);  // 8 is header size; 32 is entry size
                    // If the header claims more entries than the array holds, the copy throws;
                    // false is returned, and the entries decoded so far are kept.
                    Array.Copy(bytes, offset, tmpArray, 0, 32);
                    _entries.Add(new BindingEntry(tmpArray));
                }
            } catch {
                return false;
            }
            return true;
        }

        //============================================================
        // Private methods
        //============================================================

        private int _CalculateP2PTableID(byte[] data) {
            // Hashes data with MD5, XORs the 16 hash bytes into one byte and puts it below the
            // client MAC; for example MAC 0x05 and an XOR result of 0x3A give 0x053A.
            UInt16 partialTableId = 0x0000;
            byte localMac = 0x0000;
            MD5 md5 = MD5.Create();
            byte[] hash = md5.ComputeHash(data);
            foreach (byte b in hash) {
                localMac ^= b;
            }
            partialTableId |= _clientMac;
            partialTableId <<= 8;
            partialTableId |= localMac;
            return Convert.ToInt32(partialTableId);
        }

        private int _CalculateP2PTableID() {
            // This table id depends only on the client object ids of the entries: each gives two
            // bytes, folded into the id; the table starts from zero.
            UInt16 partialTableId = 0x0000;
            UInt16 val;
            byte[] bytes;
            byte b1, b2;

            // Each entry gives the XOR of the outer and of the inner bytes of its client object
            // id; for example bytes 00 00 01 2C give b1 = 0x2C, b2 = 0x01 and val = 0x2C01.
            // Because all values are XORed, entry order does not matter, and two entries with the
            // same client object id cancel out.
            foreach (BindingEntry entry in _entries) {
                val = 0x0000;
                // Every entry needs a Binding here, since the id is read from its client object.
                bytes= Utils.ToBytes(entry.Binding.ClientObject.Id);
                b1 = Convert.ToByte(bytes[0] ^ bytes[3]);
                b2 = Convert.ToByte(bytes[1] ^ bytes[2]);
                val |= b1;
                val <<= 8;
                val |= b2;
                partialTableId ^= val;
            }
            return Convert.ToInt32(partialTableId);
        }

        private BindingEntry _FindEntry(IP2PBinding binding) {
            foreach (BindingEntry entry in _entries) {
                // Entries without a binding, such as those decoded from bytes, are skipped; the
                // match uses the binding's Equals, not the identifiers.
                if (entry.Binding != null && entry.Binding.Equals(binding))
                    return entry;
            }
            return null;
        }
    }
}
