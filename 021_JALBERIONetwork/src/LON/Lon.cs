/*
 * Models the state of a LON node and the mode requested for it. LonNodeStatus reads its state
 * either from byte 11 of a raw query-status response or from a single state byte. It compares by
 * that state alone and names it through a shared table that is built on first use. LonNodeMode
 * wraps an int mode code, and implicit conversions let the code and the struct be used in place of
 * each other.
 */
#pragma warning disable 1591

namespace JALBERIO.Network.LON
{
	using System;
    using System.Collections;


    public class LonNodeStatus
    {
        public const byte NODE_STATE_APPL_UNCONFIG = 2;
        const string STR_NODE_STATE_APPL_UNCONFIG = "Application unconfigured";
        public const byte NODE_STATE_NO_APPL_UNCONFIG = 3;
        const string STR_NODE_STATE_NO_APPL_UNCONFIG = "Application less";
        public const byte NODE_STATE_CFG_ONLINE = 4;
        const string STR_NODE_STATE_CFG_ONLINE = "Configured Online";
        public const byte NODE_STATE_CFG_OFFLINE = 6;
        const string STR_NODE_STATE_CFG_OFFLINE = "Configured Offline";
        public const byte NODE_STATE_SOFT_OFFLINE = 12;
        const string STR_NODE_STATE_SOFT_OFFLINE = "Offline";
        public const byte NODE_STATE_CFG_BYPASS = 0x8c;
        const string STR_NODE_STATE_CFG_BYPASS = "Configuration ByPass";
        public const byte NODE_STATE_ABSENT = 0xe0;
        const string STR_NODE_STATE_ABSENT = "Absent";
        public const byte NODE_STATE_UNKNOWN = 0xe1;
        const string STR_NODE_STATE_UNKNOWN = "Unknown";
        public const byte ABSENT = NODE_STATE_ABSENT;
        public const byte UNKNOWN = NODE_STATE_UNKNOWN;
        /// <summary>
        /// Raw query-status response; when it is set, it takes precedence over status.
        /// </summary>
        byte[] payload;
        /// <summary>
        /// Fallback state, used only while payload is null.
        /// </summary>
        byte status = NODE_STATE_ABSENT;
        /// <summary>
        /// Shared by all instances and filled on the first ToString call.
        /// </summary>
        static Hashtable statusIDtoStringDict;

        public LonNodeStatus(byte[] queryStatusResponse)
        {
            // status keeps its Absent default, so passing null here makes nodeState report 0xe0
            // (Absent).
            payload = queryStatusResponse;
        }

        public LonNodeStatus(byte status)
        {
            this.status = status;
        }

        public byte nodeState
        {
            get
            {
                // The state byte is at offset 11, so the response must hold at least 12 bytes or
                // this read throws.
                if (payload != null)
                    return payload[11];
                else return status;
            }
        }
    
        #region System.Object overrides

        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            if (obj is LonNodeStatus)
            {
                // Only the state is compared, so a response whose byte 11 is 4 equals new
                // LonNodeStatus(4), and equals the byte 4 through the implicit conversion.
                return nodeState == ((LonNodeStatus)obj).nodeState;
            }
            return false;
        }

        public override int GetHashCode()
        {
            return nodeState.GetHashCode();
        }

        public static bool operator ==(LonNodeStatus s1, LonNodeStatus s2)
        {
            // The casts to object avoid calling this operator again; two null references compare
            // equal.
            if ((object)s1 != null) return s1.Equals(s2);
            return (object)s2 == null;
        }

        public static bool operator !=(LonNodeStatus s1, LonNodeStatus s2)
        {
            if ((object)s1 != null) return !s1.Equals(s2);
            return (object)s2 != null;
        }

        public override string ToString()
        {
            // The keys are the byte constants, boxed as bytes, so lookups must also use a byte,
            // which nodeState provides.
            if (statusIDtoStringDict == null)
            {
                statusIDtoStringDict = new Hashtable(10);
                statusIDtoStringDict.Add(NODE_STATE_APPL_UNCONFIG, STR_NODE_STATE_APPL_UNCONFIG);
                statusIDtoStringDict.Add(NODE_STATE_NO_APPL_UNCONFIG, STR_NODE_STATE_NO_APPL_UNCONFIG);
                statusIDtoStringDict.Add(NODE_STATE_CFG_ONLINE, STR_NODE_STATE_CFG_ONLINE);
                statusIDtoStringDict.Add(NODE_STATE_CFG_OFFLINE, STR_NODE_STATE_CFG_OFFLINE);
                statusIDtoStringDict.Add(NODE_STATE_SOFT_OFFLINE, STR_NODE_STATE_SOFT_OFFLINE);
                statusIDtoStringDict.Add(NODE_STATE_CFG_BYPASS, STR_NODE_STATE_CFG_BYPASS);
                statusIDtoStringDict.Add(NODE_STATE_ABSENT, STR_NODE_STATE_ABSENT);
                statusIDtoStringDict.Add(NODE_STATE_UNKNOWN, STR_NODE_STATE_UNKNOWN);
            }

            // A state code with no entry, such as 5, is not in the table, so the Hashtable indexer
            // returns null.
            return (string) statusIDtoStringDict[nodeState];
        }

        /// <summary>
        /// Lets a plain state byte, such as NODE_STATE_CFG_ONLINE, be passed or compared wherever a
        /// LonNodeStatus is expected.
        /// </summary>
        public static implicit operator LonNodeStatus(byte status)
        {
            return new LonNodeStatus(status);
        }
    }
    #endregion

	public struct LonNodeMode
	{
        public const int SOFT_OFFLINE  = 0;
        public const int ONLINE        = 1;
        public const int APPLESS       = 3;
        public const int CONFIGURED    = 4;
        public const int UNCONFIGURED  = 5;
        public const int HARD_OFFLINE  = 6;
        /// <summary>
        /// These aliases reuse the six base codes, so DISABLED and WINK are both 6 and cannot be
        /// told apart once stored.
        /// </summary>
        public const int OFFLINE       = SOFT_OFFLINE;
        public const int nmOffline     = SOFT_OFFLINE;
        public const int CONFIGURATION = SOFT_OFFLINE;
        public const int NORMAL        = ONLINE;
        public const int Normal        = ONLINE;
        public const int nmOnline      = ONLINE;
        public const int FLUSH_WAIT    = APPLESS;
        public const int FLUSH         = CONFIGURED;
        public const int ForceOnline   = CONFIGURED;
        public const int DISABLED      = HARD_OFFLINE;
        public const int WINK          = HARD_OFFLINE;

		/// <summary>
		/// A default LonNodeMode holds 0, which is SOFT_OFFLINE.
		/// </summary>
		private int mode;
		public static implicit operator int(LonNodeMode mode)
		{
			return mode.mode;
		}

		public static implicit operator LonNodeMode(int mode)
		{
			return new LonNodeMode(mode);
		}

		public LonNodeMode(int mode)
		{
			this.mode = mode;
		}
	}
}

#pragma warning restore 1591
