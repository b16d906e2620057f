/*
 * Holds one conversion message with its severity; the description is also what ToString returns.
 */
using System;

namespace JALBERIO.FX.GatewayConverter
{
    class ConversionError
    {
        /// <summary>
        /// Undefined is the default value; Warning and Critical are the levels the converter counts
        /// and reports.
        /// </summary>
        internal enum Level
        {
            Undefined,
            Warning,
            Critical
        }

        private Level m_eLevel;
        private String m_strDescription = null;

        internal ConversionError(Level eLevel, String strDescription)
        {
            m_eLevel = eLevel;
            m_strDescription = strDescription;
        }

        public override string ToString()
        {
            return m_strDescription;
        }

        public String Description
        {
            get
            {
                return m_strDescription;
            }
        }

        public Level ErrorLevel
        {
            get
            {
                return m_eLevel;
            }
        }
    }
}
