using System.Collections.Generic;

using JALBERIO.Common;
using JALBERIO.Common.Network;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Interface defining a NetworkProfileBuilder
    /// </summary>
    public interface INetworkProfileBuilder : IUnknownBuilder
	{
        /// <summary>
        /// Delivers the result of a particular builder
        /// </summary>
        /// <returns>The built network profile</returns>
        INetworkProfile GetResult();

        /// <summary>
        /// Created a empty network profile
        /// </summary>
        void AddNetworkProfile();
        
        /// <summary>
        /// Must create a network item and add it to the network profile
        /// </summary>
        void AddNetworkItem(string strKey, 
                            string strName, 
                            IType oType, 
                            Dictionary<string, IType> oDictTypeOverrides,
                            eDirection Direction, 
                            bool bPermanent, 
                            IValue oValue, 
                            short nExportIndex, 
                            GraphicPoint oCanvasLocation);
    }
}
