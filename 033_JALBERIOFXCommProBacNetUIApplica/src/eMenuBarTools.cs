/*
 * Names the two Tools menu items, settings and box flow test.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Tools submenus.
   /// </summary>
   public enum eMenuBarTools
   {
      KEY_SETTINGS,
      KEY_BOX_FLOW_TEST
   }
}
