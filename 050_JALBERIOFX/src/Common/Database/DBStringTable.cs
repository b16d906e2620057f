/*
 * Builds the display widget string table: AddString stores each message's converted bytes under
 * the message text, and Offset returns the table's current Size.
 */
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Common.Database
{
   public class DBStringTable : DBTable
   {
      public DBStringTable()
         : base(new TableKey(eDBTable.DISPLAY_WIDGET_STRING_TABLE))
      {
      }

      public void AddString(string msg)
      {
         AddBytes(msg, BaseConverter.StringToByte(msg));
      }

      public int Offset
      {
         get
         {
            return this.Size;
         }
      }

   }
}
