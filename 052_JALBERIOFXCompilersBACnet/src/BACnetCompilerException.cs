using System;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Raised during compilation. The error code says which rule failed and AddInfo carries the
    /// detail, such as a length, value or generated hex.
    /// </summary>
    public class BACnetCompilerException : Exception
    {
        private eBACnetCompilerError _Phase;
        private string _AddInfo;

        /// <summary>
        /// Cridar quan no es coneix els els Info tècnics de la Propietat
        /// </summary>
        /// <param name="CompilerError">Codi d'error general</param>
        public BACnetCompilerException(eBACnetCompilerError CompilerError)
        {
            // An empty string rather than null, so AddInfo can be concatenated or shown without a
            // null check.
            FillFullInfo(CompilerError, "");
        }

        /// <summary>
        /// Cridar quan es conegui específicament l'error de la Propietat
        /// </summary>
        /// <param name="CompilerError">Codi d'error general</param>
        /// <param name="AddInfo">Valor específic com el length d'una propietat</param>
        public BACnetCompilerException(eBACnetCompilerError CompilerError, string AddInfo)
        {
            FillFullInfo(CompilerError, AddInfo);
        }

        /// <summary>
        /// Both constructors go through here so the two fields are always set together.
        /// </summary>
        private void FillFullInfo(eBACnetCompilerError CompilerError, string AddInfo)
        {
            _Phase = CompilerError;
            _AddInfo = AddInfo;
        }

        public eBACnetCompilerError CompilerError
        {
            get
            {
                return _Phase;
            }
        }

        public string AddInfo
        {
            get
            {
                return _AddInfo;
            }
        }
    }

    /// <summary>
    /// Kinds of failure the compiler reports. The VA, SA and MSA "Full" codes mean the matching
    /// area has no room left.
    /// </summary>
    public enum eBACnetCompilerError
    {
        PropertyUnknown,
        WrongCDB_Position,
        LengthUnmatchWithValue,
        VA_UnknownType,
        VA_Full,
        SA_Full,
        MSA_Full,
        StringExceedMaxSpace,
    }
}
