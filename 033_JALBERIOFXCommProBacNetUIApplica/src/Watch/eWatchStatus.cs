/*
 * Names the status values a watch entry can report, from online to note.
 */
using System;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
   [Flags]
   public enum eWatchStatus
   {
      ONLINE = 0x01,
      OFFLINE = 0x02,
      CAUTION = 0x03,
      WARNING = 0x04,
      NOTE = 0x05
   }
}
