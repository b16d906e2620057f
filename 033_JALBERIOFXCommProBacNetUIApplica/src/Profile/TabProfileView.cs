using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
   /// <summary>
   /// Profile tab pages.
   /// </summary>
   public enum TabProfileView
   {
      /// <summary>
      /// The first tab is 0 and the second is 1. Reordering them changes the values.
      /// </summary>
      KEY_BACNET_PROFILE,
      KEY_FX_CUSTOM_POINTS
   }
}
