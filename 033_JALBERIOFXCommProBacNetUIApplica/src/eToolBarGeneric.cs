using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Generic toolbar items.
   /// </summary>
   public enum eToolBarGeneric
   {
      /// <summary>
      /// Settings is 0 and About is 1. Reordering them changes the values.
      /// </summary>
      KEY_SETTINGS,
      KEY_ABOUT_INFO
   }
}
