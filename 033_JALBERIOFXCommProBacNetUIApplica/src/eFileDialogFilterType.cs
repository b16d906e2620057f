using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// File Dialog filter types.
   /// </summary>
   public enum eFileDialogFilterType
   {
      /// <summary>
      /// Application file filter.
      /// </summary>
      Application,
      /// <summary>
      /// Firmware file filter.
      /// </summary>
      Firmware
   }
}
