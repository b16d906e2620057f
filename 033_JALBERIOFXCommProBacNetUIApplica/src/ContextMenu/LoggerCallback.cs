using System;

namespace JALBERIO.FXCommProBacNet.UI.Application.ContextMenu
{
   /// <summary>
   /// Logger callback.
   /// </summary>
   /// <param name="sLine">Full line.</param>
   public delegate void LoggerCallback(String sLine);
}
