/*
 * Holds table content as a hex string and turns it into the inherited byte array only when bytes
 * or Size are first asked for. Logging is passed on to an external source when one has been set.
 */
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Converters;
using System.IO;

namespace JALBERIO.FX.Common.Database
{
    public class DBWrappingStreamTable : DBTable, ILogSource
    {
        #region properties
        private string m_wrappedString;
            #endregion

        /// <summary>
        /// Optional. GetLoggingInfo returns null while this is unset.
        /// </summary>
        private ILogSource m_externalLogger; 
        
        public DBWrappingStreamTable(ITableKey tableType)
            : this(tableType, 0)
        {
        }
        
        /// <summary>
        /// The single length is used as both the table length and the header length.
        /// </summary>
        public DBWrappingStreamTable(ITableKey tableType, int headerLength)
            : this(tableType, headerLength, headerLength)
        {
        }

        public DBWrappingStreamTable(ITableKey tableType, int tableLenght, int headerLength)
            : base(tableType, tableLenght, headerLength)
        {
        }

        
        public Stream GetLoggingInfo(eLogFormat format)
        {
            Stream result = null;
            if (m_externalLogger != null)
            { 
                result = m_externalLogger.GetLoggingInfo(format);
            }
            return result;
        }

        public void SetWrappedHexString(string hexString)
        {
            m_wrappedString = hexString;
        }

        public void SetExternalLogger(ILogSource logSource) 
        {
            m_externalLogger = logSource;
        }
        
        /// <summary>
        /// Converts at most once per string. Clearing the string makes later calls return the same
        /// array until SetWrappedHexString is called again.
        /// </summary>
        public override ByteArray GetByteArray()
        {
            if (!string.IsNullOrEmpty(m_wrappedString))
            {
                m_InnerArray = new ByteArray(BaseConverter.HexToByte(m_wrappedString));
                m_wrappedString = null;
            }
            return m_InnerArray;
        }

        public override int Size
        {
            get
            {
                // Size forces the pending conversion, so the count reflects the wrapped data and
                // not an empty array.
                if (!string.IsNullOrEmpty(m_wrappedString))
                { 
                    GetByteArray();
                }
                return m_InnerArray.Count;
            }
        }

    }
}
