/*
 * Names the Connection menu's two items: opening at 0, closing at 1.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Connection submenus.
   /// </summary>
   public enum eMenuBarConnection
   {
      KEY_OPEN_CONNECTION,
      KEY_CLOSE_CONNECTION
   }
}
