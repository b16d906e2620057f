using System;

namespace JALBERIO.FXCommProN2.Server {

    /// <summary>
    /// Describes the N2 Device Status Response as specifed in the FX Comm Pro N2 Server API Document.
    /// </summary>
    public struct N2DeviceStatus {
        #region Status Bit Enumerations
        /// <summary>
        /// Describes the valid values for the <see cref="N2DeviceStatus.RunMode"/> property.
        /// </summary>
        public enum eRunMode : byte {
            IDLE = 0,

            /// <summary>
            /// Device is busy with time downloads, hardware resets, RAM-disk downloads, etc
            /// </summary>
            BUSY = 0x01,

            /// <summary>
            /// Device is running the init section of FX application.
            /// </summary>
            INIT = 0x02,

            /// <summary>
            /// Device is operational.
            /// </summary>
            WORKING = 0x03,
        }
        #endregion

        #region Constants
        private const ushort UOM_MASK = 0x0040;

        private const ushort FAULT_MASK = 0x0080;

        private const ushort RUN_MODE_MASK = 0x0003;

        /// <summary>
        /// Overlaps the run-mode, pass-through and unit bits, so those bits hold the error code
        /// when the fault bit is set. NETWORK_FAULT (0xFFFF) gives ErrorFlag true and ErrorCode
        /// 0x7F.
        /// </summary>
        private const ushort ERROR_CODE_MASK = 0x7f;

        private const ushort PT_ACTIVE_MASK = 0x8;

        /// <summary>
        /// Value to indicate that our network is down.
        /// </summary>
        public const ushort NETWORK_FAULT = 0xFFFF;
        #endregion

        #region Public Fields
        public byte[] ModelNumber;

        public ushort DaysInService;

        /// <summary>
        /// Contains various status bits as described in the FX Comm Pro N2 Server API Document.
        /// </summary>
        public readonly ushort Status;
        #endregion

        #region Constructors
        /// <summary>
        /// Constructs a Device Status object from a byte array.
        /// </summary>
        /// <remarks>
        /// This is the constructor to be primarily used by consumers of this API.
        /// </remarks>
        /// <param name="payload">Should be 12 bytes.</param>
        public N2DeviceStatus(byte[] payload) {
            this.ModelNumber = new byte[8];

            Array.Copy(payload, 0, this.ModelNumber, 0, 8);

            // BitConverter reads the days in the machine's byte order, unlike Status below, which
            // is built big-endian. Payload must hold at least 12 bytes or this constructor throws.
            this.DaysInService = BitConverter.ToUInt16(payload, 8);
            // note the swap due to Big Endian vs. Little Endian as received from the FX-Comm-Pro Server
            this.Status = (ushort)((payload[10] * 256) + payload[11]);
        }

        /// <summary>
        /// Status-only instance, with ModelNumber null.
        /// </summary>
        public N2DeviceStatus(ushort status) {
            this.Status = status;
            this.ModelNumber = null;
            this.DaysInService = 0;
        }
        #endregion

        #region Static Operators
        public static bool operator ==(N2DeviceStatus op1, N2DeviceStatus op2) {
            if (op1.Status != op2.Status) {
                return false;
            } else if (op1.RunMode != op2.RunMode) {
                return false;
            } else if (op1.ErrorFlag != op2.ErrorFlag) {
                return false;
            }

            // not comparing strings as values shouldn't change

            return true;
        }

        public static bool operator !=(N2DeviceStatus op1, N2DeviceStatus op2) {
            return !(op1 == op2);
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Compares only the derived flags, so 0x0081 and 0x0082 are Equals but not ==.
        /// </summary>
        public override bool Equals(object obj) {
            bool equals = true;
            try {
                N2DeviceStatus status = (N2DeviceStatus)obj;

                // we're really just concerned with these values
                if (this.ErrorFlag != status.ErrorFlag || this.RunMode != status.RunMode || this.UoMSetFlag != status.UoMSetFlag || this.IsPassThroughActive != status.IsPassThroughActive) {
                    equals = false;
                }
            } catch {
                // A null or non-N2DeviceStatus argument makes the cast throw and yields false.
                equals = false;
            }

            return equals;
        }

        public override int GetHashCode() {
            return base.GetHashCode();
        }
        #endregion

        #region Computed Properties
        public bool UoMSetFlag {
            get {
                return this.ErrorFlag ? false : ((this.Status & UOM_MASK) != 0);
            }
        }

        public eRunMode RunMode {
            get {
                // With the fault bit set, the low bits are an error code, so run mode reads IDLE;
                // for example 0x0083 gives IDLE and ErrorCode 3.
                return this.ErrorFlag ? eRunMode.IDLE : ((eRunMode)(Status & RUN_MODE_MASK));
            }
        }

        public bool IsPassThroughActive {
            get {
                return this.ErrorFlag ? false : ((this.Status & PT_ACTIVE_MASK) != 0);
            }
        }


        public bool ErrorFlag {
            get {
                return (this.Status & FAULT_MASK) != 0;
            }
        }

        public byte ErrorCode {
            get {
                // Not gated by ErrorFlag; 0x0043 yields 0x43 even though no fault is set.
                return (byte)(Status & ERROR_CODE_MASK);
            }
        }

        #endregion
    }
}
