using System;

namespace JALBERIO.FXCommProBacNet.UI.Application.Forms
{
   /// <summary>
   /// A generic interface for all operation forms.
   /// </summary>
   public interface ISyncOperation
   {
      /// <summary>
      /// Abort completed event.
      /// </summary>
      event EventHandler<EventArgs> AbortCompletedEvent;

      /// <summary>
      /// Aborts a generic operation.
      /// </summary>
      void AbortOperation();
   }
}
