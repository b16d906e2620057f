/*
 * Extracts a single network point. An output point loses every target it feeds. A point with any
 * other direction loses its source, and no owning element is passed. The results are gathered in a
 * new ElementExtractionInfo, which is returned.
 */
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class AppPointExtractor : AppElementExtractor
    {
        #region Constructos
        public AppPointExtractor()
        {
        }
        #endregion

        #region AppElementExtractor
        public override ElementExtractionInfo ExtractElement( ApplicationSynchronizer synchronizer, IApplicationTemplate oApplication, object oElement )
        {
            INetworkItem oNetworkItem = oElement as INetworkItem;

            m_info = new ElementExtractionInfo(oNetworkItem);

            // Only Output counts as a source; every other direction value takes the target branch.
            if (oNetworkItem.Direction == eDirection.Output)
                pDisconnectAndRemoveTargets(synchronizer, oApplication, oNetworkItem as ISource);
            else
                pDisconnectAndRemoveSource(synchronizer, oApplication, null, oNetworkItem as ITarget, 0);
            return m_info;
        }

        #endregion
    }
}
