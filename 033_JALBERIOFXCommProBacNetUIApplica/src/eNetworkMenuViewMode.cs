using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Network view mode for menu.
   /// </summary>
   public enum eNetworkMenuViewMode
   {
      /// <summary>
      /// Values are 0 to 4. The two grouping modes come after the three display modes.
      /// </summary>
      KEY_LARGE_ICON,
      KEY_TILE,
      KEY_LIST,
      KEY_GROUP_BY_DNET,
      KEY_GROUP_BY_MAC
   }
}
