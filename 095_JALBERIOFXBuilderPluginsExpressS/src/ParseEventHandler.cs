/*
 * Handles parse events by doing nothing: the event kind and device application ID passed to
 * HandleEvent are ignored.
 */
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Common;

namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class ParseEventHandler : IParseEventHandler
    {
        #region IParseEventHandler Members

        public void HandleEvent(JALBERIO.Common.Application.Data.eParseEvent ParseEvent, int nDeviceAppID)
        {
      
        }
        #endregion
    }
}
