using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Network toolbar items.
   /// </summary>
   public enum eToolBarNetwork
   {
      /// <summary>
      /// Scan is 0 and Autoscan is 1. Reordering them changes the values.
      /// </summary>
      KEY_SCAN,
      KEY_AUTOSCAN
   }
}
