/*
 * Decodes one 10-byte record of the diagnostic table: state and sub-state in bytes 0 and 1, last
 * failure time in bytes 2 to 5, error info and error code in bytes 6 and 7, and a failure count in
 * bytes 8 and 9. The record is read-only here: Compile always throws, and the only constructor
 * decodes bytes.
 */
using System;

namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler {
    class DiagnosticEntry : ICompilable {
        //============================================================
        // Public members
        //============================================================
        public const int LENGTH = 10;              // In bytes


        //============================================================
        // Private members
        //============================================================
        protected IP2PBinding _bindingData;
        private int _currentState;
        private int _currentSubState;
        private int _lastFailureTime;
        private int _lastErrorInfo;
        private int _lastErrorCode;
        private int _numberOfFailures;


        //============================================================
        // Constructors
        //============================================================
        public DiagnosticEntry(byte[] bytes) {
            this.Decompile(bytes);
        }


        //============================================================
        // Properties
        //============================================================
        public IP2PBinding Binding {
            // Null until a caller sets it through the internal setter; decoding never fills it.
            get { return _bindingData; }
            internal set { _bindingData = value; }
        }

        public int Length {
            get { return LENGTH; }
        }

        public int CurrentState {
            get { return _currentState; }
        }

        public int CurrentSubState {
            get { return _currentSubState; }
        }

        public int LastFailureTime {
            get { return _lastFailureTime; }
        }

        public int LastErrorInfo {
            get { return _lastErrorInfo; }
        }

        public int LastErrorCode {
            get { return _lastErrorCode; }
        }

        public int NumberOfFailures {
            get { return _numberOfFailures; }
        }


        //============================================================
        // ICompileable implementation
        //============================================================
        public byte[] Compile() {
            throw new Exception("Diagnostic Table is never compiled by CommPro.");
        }

        public bool Decompile(byte[] bytes) {
            int tmp = 0;
            try {
                _currentState = bytes[0];
                _currentSubState = bytes[1];
                // Multi-byte values are read most-significant byte first; a first byte of 0x80 or
                // more makes the failure time negative.
                tmp |= bytes[2];
                tmp <<= 8;
                tmp |= bytes[3];
                tmp <<= 8;
                tmp |= bytes[4];
                tmp <<= 8;
                tmp |= bytes[5];
                _lastFailureTime = tmp;
                _lastErrorInfo = bytes[6];
                _lastErrorCode = bytes[7];
                tmp = 0;
                tmp |= bytes[8];
                tmp <<= 8;
                tmp |= bytes[9];
                _numberOfFailures = tmp;
            } catch {
                // An array shorter than 10 bytes ends here, with the fields already read left set.
                return false;
            }
            return true;
        }
    }
}
