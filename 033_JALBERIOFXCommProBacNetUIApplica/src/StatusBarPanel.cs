using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
   /// <summary>
   /// Statusbar panels.
   /// </summary>
   public enum StatusBarPanel
   {
      /// <summary>
      /// Connection icon panel.
      /// </summary>
      eConnectionIconPanel,
      /// <summary>
      /// Logger panel.
      /// </summary>
      eLoggerPanel
   }
}
