/*
 * Names the File menu items: session and template load and save, then KEY_EXIT at 4.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// File submenus.
   /// </summary>
   public enum eMenuBarFile
   {
      KEY_LOAD_SESSION,
      KEY_SAVE_SESSION,
      KEY_DEVICE_TEMPLATE_LOAD,
      KEY_DEVICE_TEMPLATE_SAVE,
      KEY_EXIT
   }
}
