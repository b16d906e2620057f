/*
 * Holds the diagnostic table as a DiagnosticHeader followed by one DiagnosticEntry per element,
 * and decodes it from a byte array: 2 header bytes, then 10 bytes per entry. Decoding takes the
 * header count as the number of entries to read. Compile always throws, and Clear resets to an
 * empty table.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler {
    class DiagnosticTable : ICompilable {
        //============================================================
        // Protected constants
        //============================================================
        protected const int MAX_SIZE = 0x10000;    // 64K

        //============================================================
        // Protected members
        //============================================================
        protected DiagnosticHeader _header;
        protected List<DiagnosticEntry> _entries;


        //============================================================
        // Constructors
        //============================================================
        public DiagnosticTable() {
            _header = new DiagnosticHeader();
            _entries = new List<DiagnosticEntry>();
        }
        public DiagnosticTable(byte[] bytes) {
            _entries = new List<DiagnosticEntry>();
            this.Decompile(bytes);
        }


        //============================================================
        // Properties
        //============================================================
        public DiagnosticHeader Header {
            get { return _header; }
        }

        public List<DiagnosticEntry> Entries {
            get { return _entries; }
        }

        public int Length {
            // For example a count of 4 gives 2 + 40 = 42 bytes; the count comes from the header,
            // not from Entries.
            get { return 2 + (_header.NumberOfElements * 10); }
        }


        //============================================================
        // ICompilable methods
        //============================================================
        public byte[] Compile() {
            throw new Exception("Diagnostic Table is never compiled by CommPro.");
        }

        public bool Decompile(byte[] bytes) {
            _entries.Clear();

            try {
                // Input shorter than 2 bytes makes the header copy throw, and false is returned.
                byte[] tmpArray = new byte[bytes.Length];

                //============================================================
                // First decompile header
                //============================================================
                Array.Copy(bytes, 0, tmpArray, 0, 2);           // 2 for header length
                _header = new DiagnosticHeader(tmpArray);

                //============================================================
                // Now decompile entries
                //============================================================
                tmpArray = new byte[10];
                for (int i = 0; i < _header.NumberOfElements; i++) {
                    int offset = 2 + (i * 10);      // 2 is header size; 10 is entry size
                    // A count larger than the array allows makes the copy throw; false is
                    // returned, and the entries decoded so far stay.
                    Array.Copy(bytes, offset, tmpArray, 0, 10);
                    _entries.Add(new DiagnosticEntry(tmpArray));
                }
            } catch {
                return false;
            }
            return true;
        }

        //============================================================
        // Internal methods
        //============================================================
        
        /// <summary>
        /// Resets the header and clears the diagnostic entries
        /// </summary>
        internal void Clear() {
            // A fresh header has a count of 0, so Length becomes 2.
            _header = new DiagnosticHeader();
            _entries.Clear();
        }
    
    }
}
