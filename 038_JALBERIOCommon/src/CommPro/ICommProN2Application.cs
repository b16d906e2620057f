/*
 * Redeclares ProtocolProfile as IN2FXProfile, which hides the base property, so implementers must
 * supply both.
 */
using JALBERIO.Common.Network.N2;

namespace JALBERIO.Common.CommPro
{
    public interface ICommProN2Application : ICommissioningApplication
    {
        #region Properties
        IN2FXProfile ProtocolProfile { get; }
        #endregion
    }
}
