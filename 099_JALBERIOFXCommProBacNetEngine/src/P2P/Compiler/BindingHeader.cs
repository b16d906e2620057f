/*
 * Encodes and decodes the 8-byte header at the start of a binding table: element count in bytes 0
 * and 1, version in byte 2, loop time in byte 3, table id in bytes 4 and 5, and a spare word in
 * bytes 6 and 7. BindingTable keeps NumberOfElements in step with its entry list and sets TableID
 * just before compiling this header.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler {
    class BindingHeader : ICompilable {
        //============================================================
        // Public members
        //============================================================
        public const int LENGTH = 8;            // In bytes
        public const int VERSION = 0;

        //============================================================
        // Protected members
        //============================================================
        protected int _numElem;
        protected int _version;
        protected int _id;
        protected int _spare;
        /// <summary>
        /// Default loop time for a header not read from bytes; BindingTable.Clear brings it back by
        /// creating a new header.
        /// </summary>
        protected int _loopTime = 3;


        //============================================================
        // Constructors
        //============================================================
        public BindingHeader() { }
        public BindingHeader(byte[] bytes) {
            this.Decompile(bytes);
        }


        //============================================================
        // Properties
        //============================================================
        public int NumberOfElements {
            get { return _numElem; }
            set { _numElem = value; }
        }

        public int Version {
            get { return _version; }
        }

        public int LoopTime {
            get { return _loopTime; }
            set { _loopTime = value; }
        }

        public int TableID {
            get { return _id; }
            set { _id = value; }
        }

        public int Spare {
            get { return _spare; }
            set { _spare = value; }
        }


        //============================================================
        // Public methods
        //============================================================
        public byte[] Compile() {
            // Each Convert throws OverflowException when a value does not fit its slot, such as
            // more than 65535 elements or a loop time above 255.
            UInt16 numElem = Convert.ToUInt16(this.NumberOfElements);
            byte version = Convert.ToByte(this.Version);
            byte loopTime = Convert.ToByte(this.LoopTime);
            UInt16 tableID = Convert.ToUInt16(this.TableID);
            UInt16 spare = Convert.ToUInt16(this.Spare);

            //============================================================
            // Do the assignment
            //============================================================
            byte[] bytes = new byte[LENGTH];
            Utils.ToBytes(numElem).CopyTo(bytes, 0);
            bytes[2] = version;
            bytes[3] = loopTime;
            Utils.ToBytes(tableID).CopyTo(bytes, 4);
            Utils.ToBytes(spare).CopyTo(bytes, 6);
            return bytes;
        }

        public bool Decompile(byte[] bytes) {
            try {
                // First decompile NumberOfElements
                int tmp = 0;
                // Two-byte fields are read most-significant byte first; for example bytes 00 05
                // give 5 elements. An array shorter than 8 bytes throws and false is returned.
                tmp |= bytes[0];
                tmp <<= 8;
                tmp |= bytes[1];
                _numElem = tmp;

                // Reset tmp then continue
                tmp = 0;
                _version = bytes[2];
                _loopTime = bytes[3];
                tmp |= bytes[4];
                tmp <<= 8;
                tmp |= bytes[5];
                _id = tmp;

                tmp = 0;
                tmp |= bytes[6];
                tmp <<= 8;
                tmp |= bytes[7];
                _spare = tmp;
            } catch {
                return false;
            }
            return true;
        }
    }
}
