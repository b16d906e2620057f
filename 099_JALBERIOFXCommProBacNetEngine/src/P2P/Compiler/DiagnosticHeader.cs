/*
 * Decodes the 2-byte header of the diagnostic table, which holds only the number of entries, read
 * most-significant byte first. Compile always throws, since this table is only read.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler {
    class DiagnosticHeader : ICompilable {
        //============================================================
        // Public members
        //============================================================
        public const int LENGTH = 2;                // 2 bytes


        //============================================================
        // Protected members
        //============================================================
        protected int _numElem;


        //============================================================
        // Constructors
        //============================================================
        public DiagnosticHeader() { }
        public DiagnosticHeader(byte[] bytes) {
            this.Decompile(bytes);
        }


        //============================================================
        // Properties
        //============================================================
        public int NumberOfElements {
            get { return _numElem; }
            set { _numElem = value; }
        }


        //============================================================
        // ICompileable methods
        //============================================================
        public byte[] Compile() {
            throw new Exception("Diagnostic Table is never compiled by CommPro.");
        }

        public bool Decompile(byte[] bytes) {
            try {
                // First decompile NumberOfElements
                int tmp = 0;
                // For example bytes 00 03 give a count of 3.
                tmp |= bytes[0];
                tmp <<= 8;
                tmp |= bytes[1];
                _numElem = tmp;
            } catch {
                return false;
            }
            return true;
        }
    }
}
