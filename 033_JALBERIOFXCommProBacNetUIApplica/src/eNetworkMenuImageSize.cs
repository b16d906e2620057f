using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Network menu types.
   /// </summary>
   public enum eNetworkMenuImageSize
   {
      /// <summary>
      /// Values are 0, 1 and 2, not pixel sizes. Compare NetworkListViewImageSize.
      /// </summary>
      KEY_SMALL,
      KEY_MEDIUM,
      KEY_LARGE
   }
}
