/*
 * Names the six top-level menu bar menus, numbered implicitly from KEY_FILE at 0.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Menubar menus.
   /// </summary>
   public enum eMenuBar
   {
      KEY_FILE,
      KEY_CONNECTION,
      KEY_NETWORK,
      KEY_TOOLS,
      KEY_VIEW,
      KEY_ABOUT
   }

}
