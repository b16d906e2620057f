/*
 * Factory that returns a new, not yet shown FxVMAN2Plugin on each Make call.
 */
using JALBERIO.FXCommProN2.Plugin;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public class N2FxVmaPluginMaker : N2PluginMaker
    {
        #region N2PluginMaker Members
        public override JALBERIO.FXCommProN2.Plugin.IN2Plugin Make()
        {
            return(new FxVMAN2Plugin());
        }
        #endregion
    }
}
