/*
 * Exception that carries a category code next to its message, so a handler can tell causes apart
 * through Code instead of parsing the text.
 */
using System;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility
{
    class TemplateRegistrationException : Exception
    {
        public enum eTemplateRegistrationExceptionCode
        {
            /// <summary>
            /// Unknown is explicitly 0, and the later members follow as 1, 2 and 3.
            /// </summary>
            Unknown = 0,
            System,
            InvalidPackage,
            ExistingTemplate,

        }
        eTemplateRegistrationExceptionCode m_code;
        
        public TemplateRegistrationException( eTemplateRegistrationExceptionCode code, string msg  ): base(msg)
        {
            m_code = code;
        }

        internal eTemplateRegistrationExceptionCode Code
        {
            get
            {
                return m_code;
            }
        }
    }
}
