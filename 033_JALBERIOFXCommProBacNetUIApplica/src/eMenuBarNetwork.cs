using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Network submenus.
   /// </summary>
   public enum eMenuBarNetwork
   {
      /// <summary>
      /// Scan is 0 and Remove all is 1. Reordering them changes the values.
      /// </summary>
      KEY_SCAN,
      KEY_REMOVE_ALL
   }
}
