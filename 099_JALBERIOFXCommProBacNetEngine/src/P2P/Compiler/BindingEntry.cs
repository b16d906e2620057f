/*
 * Packs one point-to-point binding into a fixed 32-byte record and reads such a record back. An
 * entry built from an IP2PBinding takes its device, object and property identifiers, MS/TP
 * address, priority and direction flags from the binding, and refreshes them on every compile. An
 * entry built from bytes decodes the same fields with no binding attached. Byte offsets are noted
 * on the fields, and all flags share the byte at offset 29. Equality compares only the five
 * identifiers, which BindingTable uses to find the entry to remove for a binding.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.FXCommProBacNet.Engine.P2P.Compiler {
    class BindingEntry : ICompilable {
        //============================================================
        // Public members
        //============================================================
        public const int LENGTH = 32;           // In bytes


        //============================================================
        // Protected members
        //============================================================
        protected IP2PBinding _bindingData;

        protected int _devObjID;                // 0 - 4
        protected int _objID;                   // 4 - 8
        protected int _propID;                  // 8 - 10
        protected int _internalObjID;           // 10 - 14
        protected int _internalPropID;          // 14 - 16
        protected int _netDevAddress;           // 16 - 26
        protected int _mstpDevAddress;          // 26
        protected int _arrayIdx;                // 27
        protected int _priority;                // 28
        /// <summary>
        /// Bytes 30 and 31; stays 0 since nothing assigns it.
        /// </summary>
        protected ushort _spare;                // 30

        //============================================================
        // Protected flags
        //============================================================
        protected bool _pushOnChange;           // Bit 4
        /// <summary>
        /// Bit numbers refer to the flag byte at offset 29. Bit 3 holds the inverse of _isPull, so
        /// a set bit means push.
        /// </summary>
        protected bool _arrayIndexSupported;    // Bit 0
        protected bool _rmpSupported;           // Bit 1
        protected bool _covSupported;           // Bit 2
        protected bool _isPull = true;          // Bit 3


        //============================================================
        // Constructors
        //============================================================
        public BindingEntry(IP2PBinding bindingData) {
            // Fields are filled from the binding at once, so the identifiers and Equals work
            // before the first Compile.
            _bindingData = bindingData;
            _UpdateEntry();
        }
        public BindingEntry(byte[] bytes) {
            this.Decompile(bytes);
        }


        //============================================================
        // Public properties
        //============================================================
        public IP2PBinding Binding {
            get { return _bindingData; }
            internal set { _bindingData = value; }
        }

        /// <summary>
        /// Compares this binding entry to another binding entry
        /// </summary>
        /// <param name="entry"></param>
        /// <returns>True if the two entries are equal, false otherwise</returns>
        public bool Equals(BindingEntry entry) {
            // Priority, MS/TP address and flags are ignored, so two bindings between the same
            // objects and properties count as equal even if their direction differs.
            return (this.DeviceObjectIdentifier == entry.DeviceObjectIdentifier
                && this.ObjectIdentifier == entry.ObjectIdentifier
                && this.PropertyIdentifier == entry.PropertyIdentifier
                && this.InternalObjectIdentifier == entry.InternalObjectIdentifier
                && this.InternalPropertyIdentifier == entry.InternalPropertyIdentifier);
        }


        //============================================================
        // ICompileable implementation
        //============================================================
        public int Length {
            get { return LENGTH; }
        }


        //============================================================
        // Flag properties
        //============================================================
        public bool UseArrayIndex {
            get { return _arrayIndexSupported; }
        }

        public bool ReadPropertyMultipleSupported {
            get { return _rmpSupported; }
        }

        public bool COVSupported {
            get { return _covSupported; }
        }

        public bool IsPull {
            get { return _isPull; }
        }

        public bool PushOnChangeSupported {
            get { return _pushOnChange; }
        }


        //============================================================
        // Properties
        //============================================================

        public int DeviceObjectIdentifier {
            get { return _devObjID; }
        }

        public int ObjectIdentifier {
            get { return _objID; }
        }

        public int PropertyIdentifier {
            get { return _propID; }
        }

        public int InternalObjectIdentifier {
            get { return _internalObjID; }
        }

        public int InternalPropertyIdentifier {
            get { return _internalPropID; }
        }

        public int MSTPDeviceAddress {
            get { return _mstpDevAddress; }
        }

        public int Priority {
            get { return _priority; }
        }


        //============================================================
        // Public methods
        //============================================================

        // ICompilable methods
        public byte[] Compile() {
            // Every field is read again from the binding first, so changes made on the binding,
            // such as through BindingTable.SetPriority or SetP2PDirection, reach the bytes; values
            // decoded from bytes are overwritten.
            _UpdateEntry();

            // Construct byte values
            UInt32 devObjID = Convert.ToUInt32(JALBERIO.FxCommProBACnet.Driver.BACnetUtility.MakeObjIdentifier((int)BACnet.Core.eBACnetObjectTypes.Device, this.DeviceObjectIdentifier));
            UInt32 objID = Convert.ToUInt32(this.ObjectIdentifier);
            // Convert.ToUInt16 and Convert.ToByte throw OverflowException for out-of-range values,
            // such as a property id above 65535 or a priority above 255.
            UInt16 propID = Convert.ToUInt16(this.PropertyIdentifier);
            UInt32 internalObjID = Convert.ToUInt32(this.InternalObjectIdentifier);
            UInt16 internalPropID = Convert.ToUInt16(this.InternalPropertyIdentifier);
            byte[] netDevAddr = new Byte[10]; // will be set later
            byte mstpDevAddr = Convert.ToByte(_mstpDevAddress);
            byte arrayIdx = Convert.ToByte(_arrayIdx);
            byte priority = Convert.ToByte(_priority);

            // Now calculate the byte values for the flags
            byte flagBytes;
            // Flags are shifted in from the highest bit down. Example: push on change, pull, COV,
            // no RPM, array index: 0, then 2, 4, 10, 20, and finally 21, which is 0x15 with bits
            // 4, 2 and 0 set.
            int flags = 0;
            flags = (flags | Convert.ToByte(_pushOnChange)) << 1;
            flags = (flags | Convert.ToByte(!_isPull)) << 1;
            flags = (flags | Convert.ToByte(_covSupported)) << 1;
            flags = (flags | Convert.ToByte(_rmpSupported)) << 1;
            flags = (flags | Convert.ToByte(_arrayIndexSupported));
            flagBytes = Convert.ToByte(flags);

            //============================================================
            // Do the assignment
            //============================================================
            byte[] bytes = new byte[LENGTH];
            Utils.ToBytes(devObjID).CopyTo(bytes, 0);
            Utils.ToBytes(objID).CopyTo(bytes, 4);
            Utils.ToBytes(propID).CopyTo(bytes, 8);
            Utils.ToBytes(internalObjID).CopyTo(bytes, 10);
            Utils.ToBytes(internalPropID).CopyTo(bytes, 14);
            // Ten zero bytes fill the network device address at offsets 16 to 25.
            netDevAddr.CopyTo(bytes, 16);
            bytes[26] = mstpDevAddr;
            bytes[27] = arrayIdx;
            bytes[28] = priority;
            bytes[29] = flagBytes;
            Utils.ToBytes(_spare).CopyTo(bytes, 30);
            return bytes;
        }

        public bool Decompile(byte[] bytes) {
            int val = 0;
            bool status = true;

            //============================================================
            // Decompile the bindings
            //============================================================
            try {
                // Multi-byte fields are read most-significant byte first; a 4-byte field whose
                // first byte is 0x80 or more comes out as a negative int.
                val |= bytes[0];
                val <<= 8;
                val |= bytes[1];
                val <<= 8;
                val |= bytes[2];
                val <<= 8;
                val |= bytes[3];
                // Keeps the low 22 bits, the instance number of a BACnet object identifier whose
                // top 10 bits hold the object type; for example 0x02000005 becomes 5.
                val &= 0x003fffff;                      // Mask off the MSB to remove obj type
                _devObjID = val;

                val = 0;
                val |= bytes[4];
                val <<= 8;
                val |= bytes[5];
                val <<= 8;
                val |= bytes[6];
                val <<= 8;
                val |= bytes[7];
                _objID = val;

                val = 0;
                val |= bytes[8];
                val <<= 8;
                val |= bytes[9];
                _propID = val;

                val = 0;
                val |= bytes[10];
                val <<= 8;
                val |= bytes[11];
                val <<= 8;
                val |= bytes[12];
                val <<= 8;
                val |= bytes[13];
                _internalObjID = val;

                val = 0;
                val |= bytes[14];
                val <<= 8;
                val |= bytes[15];
                _internalPropID = val;

                //============================================================
                // netDevAddress will be set later, so skip
                //============================================================
                _mstpDevAddress = bytes[26];

                _arrayIdx = bytes[27];

                _priority = bytes[28];

                //============================================================
                // Parse flags
                //============================================================
                _arrayIndexSupported = Convert.ToBoolean(bytes[29] & 0x1);
                _rmpSupported = Convert.ToBoolean(bytes[29] & 0x2);
                _covSupported = Convert.ToBoolean(bytes[29] & 0x4);
                _isPull = !Convert.ToBoolean(bytes[29] & 0x8);
                _pushOnChange = Convert.ToBoolean(bytes[29] & 0x10);
            } catch {
                // An array shorter than 30 bytes throws before the flags are read. Fields decoded
                // before that keep their new values, and false is returned.
                status = false;
            }
            return status;
        }

        //============================================================
        // Private methods
        //============================================================
        private void _UpdateEntry() {
            // serverObjInfo holds the binding's ClientObject and clientObjInfo its ServerObject.
            // Device id, object id and MS/TP address come from the latter, the internal object id
            // from the former.
            IP2PObjectInfo serverObjInfo = _bindingData.ClientObject;
            IP2PObjectInfo clientObjInfo = _bindingData.ServerObject;
            _devObjID = clientObjInfo.ParentController.DeviceId;
            _objID = clientObjInfo.Id;
            // The property id is set only when the object lists a Present_Value property, and then
            // always to that id; otherwise the previous value stays, which is 0 for a new entry.
            foreach (IP2PPropertyInfo propInfo in clientObjInfo.Properties) {
                if (propInfo.Id == (int)JALBERIO.BACnet.Core.eBACnetPropertyIdentifier.PresentValue) {
                    _propID = (int)propInfo.Id;
                }
            }
            _internalObjID = serverObjInfo.Id;
            foreach (IP2PPropertyInfo propInfo in serverObjInfo.Properties) {
                if (propInfo.Id == (int)JALBERIO.BACnet.Core.eBACnetPropertyIdentifier.PresentValue) {
                    _internalPropID = (int)propInfo.Id;
                }
            }
            _mstpDevAddress = clientObjInfo.ParentController.MacAddress;
            _priority = _bindingData.Priority;
            _ParseFlags(_bindingData);
        }

        private void _ParseFlags(IP2PBinding bindingData) {
            _pushOnChange = bindingData.PushOnChange;
            // Any direction other than Pull counts as push.
            _isPull = (bindingData.P2PDirection == eP2PDirection.Pull) ? true : false;
            _rmpSupported = bindingData.RPMSupported;
            _covSupported = bindingData.COVSupported;
            _arrayIndexSupported = bindingData.ArrayIndexSupported;
        }
    }
}
