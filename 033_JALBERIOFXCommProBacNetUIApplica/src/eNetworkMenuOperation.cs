using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Network menu operations.
   /// </summary>
   public enum eNetworkMenuOperation
   {
      /// <summary>
      /// Values are 0 to 2 in the order shown. Reordering them changes the values.
      /// </summary>
      KEY_ADD_DEVICES,
      KEY_VIEW,
      KEY_ICON_DIMENSION
   }
}
