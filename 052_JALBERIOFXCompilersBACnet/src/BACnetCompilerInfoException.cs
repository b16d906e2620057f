/*
 * An exception that carries one eBACnetCompilerInfoError code. BACnetCompilerPropRef and
 * BACnetCompilerPropRefPVswIO throw it with ErrorCreatingRef when a reference string gives the
 * wrong byte count.
 */
using System;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerInfoException : Exception
    {
        private eBACnetCompilerInfoError _Error;

        public BACnetCompilerInfoException(eBACnetCompilerInfoError CompilerInfoError)
        {
            _Error = CompilerInfoError;
        }

        public eBACnetCompilerInfoError BACnetCompilerInfoError
        {
            get
            {
                return _Error;
            }
        }
    }

    public enum eBACnetCompilerInfoError
    {
        ErrorCreatingConst,
        ErrorCreatingSA,
        ErrorCreatingVA,
        ErrorCreatingMSA,
        ErrorCreatingSVA,
        ErrorCreatingRef,
        ErrorCreatingRefPV,
    }

}
