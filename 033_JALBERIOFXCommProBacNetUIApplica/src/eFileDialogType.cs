using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// File dialog types.
   /// </summary>
   public enum eFileDialogType
   {
      /// <summary>
      /// Open file dialog.
      /// </summary>
      Open,
      /// <summary>
      /// Save file dialog.
      /// </summary>
      Save
   }
}
