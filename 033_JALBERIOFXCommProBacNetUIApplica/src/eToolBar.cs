/*
 * Names the three toolbars: Connection at 0, Network 1, Generic 2.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Toolbars.
   /// </summary>
   public enum eToolBar
   {
      Connection,
      Network,
      Generic
   }
}
