using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Interface defining a LON-Profile builder
    /// </summary>
    public interface ILONProfileBuilder : IUnknownBuilder
    {
        /// <summary>
        /// Delivers the result of a particular builder
        /// </summary>
        /// <returns>The built network profile</returns>
        ILONProfile GetResult();

        /// <summary>
        /// Created an empty LON Profile
        /// </summary>
        void AddLONProfile(string strMasterDeviceID, string strProgramID, string strSelfDoc, eLONPluginMode LONPluginMode,
                           string strUserCPFile, string strLocation);

        /// <summary>
        /// Adds a functional block to the LON-Profile
        /// </summary>
        /// <param name="nKey"></param>
        /// <param name="strName"></param>
        void AddFunctionalBlock(long nKey, string strName);

        /// <summary>
        /// Adds a so called User-LON-Item
        /// </summary>
        /// <param name="strName"></param>
        /// <param name="nLONIndex"></param>
        /// <param name="strFBKey"></param>
        /// <param name="strSelfDoc"></param>
        /// <param name="strRawValue"></param>
        /// <param name="bIsSystem"></param>
        /// <param name="Direction"></param>
        /// <param name="bPermanent"></param>
        /// <param name="oType"></param>
        IHandle<ILONNetworkItem> AddLONItem(string strName, int nLONIndex, string strFBKey, string strSelfDoc, 
                                            string strRawValue, bool bIsSystem, eDirection Direction, bool bPermanent, IType oType);

        /// <summary>
        /// Adds a so called System-LON-Item
        /// </summary>
        /// <param name="strName"></param>
        /// <param name="nLONIndex"></param>
        /// <param name="strFBKey"></param>
        /// <param name="strSelfDoc"></param>
        /// <param name="strRawValue"></param>
        /// <param name="strNetworkItemKey"></param>
        IHandle<ILONNetworkItem> AddLONItem(string strName, int nLONIndex, string strFBKey, string strSelfDoc, 
                                            string strRawValue, string strNetworkItemKey);

        /// <summary>
        /// Links an additional network variable index to a LON item that was already added; needs
        /// the handle returned by AddLONItem.
        /// </summary>
        void AddLinkedNV(IHandle<ILONNetworkItem> oHandleLONItem, int nLONIndex);
    }
}
