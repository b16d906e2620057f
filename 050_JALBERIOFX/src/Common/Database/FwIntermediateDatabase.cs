/*
 * Holds a control database in Intermediate format, made of a header area without distribution data
 * and an extended area with nested sub-areas. FwDistributedDatabase checks this format when it
 * decides whether to pack extended bytes and whether to skip display bytes. SetTable also copies
 * substitution tables into the extended area, CalculatePointers adds a pointer to that area, and
 * GetExport emits it after the header area.
 */
using System;

using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Common.Database
{
   public class FwIntermediateDatabase : FwDatabase
   {
      #region contructor

      public FwIntermediateDatabase()
         : this(false)
      { }

      public FwIntermediateDatabase(bool isSlave)
         : base(isSlave)
      {
         m_DBFormat = eCDBApplicationFormat.Intermediate;
      }

      #endregion


      public override string GetExport()
      {
         String strContent = "";
         strContent = GetArea(eDBArea.HEADER_NO_DISTRIBUTION_AREA).GetHexValue()
            + GetArea(eDBArea.EXTENDED_AREA).GetHexValue();
         return strContent;
      }

      public override string GetDisplayExport()
      {
         return "";
      }
      public override string GetHexValue(eDBArea areaType, eDBTable tableType)
      {
         DBArea area = null;
         // The three extended sub-areas are not top-level entries, so they are looked up inside
         // EXTENDED_AREA. All other area types come straight from this database.
         if (areaType == eDBArea.EXTENDED_FIXED_AREA ||
             areaType == eDBArea.EXTENDED_DESCRIPTORS_AREA ||
             areaType == eDBArea.EXTENDED_VARIABLE_AREA)

            area = (DBArea)GetArea(eDBArea.EXTENDED_AREA).GetArea(areaType);
         else
            area = (DBArea)GetArea(areaType);
         return pGetHexValue(tableType, area);
      }

      public void SetArea(DBArea area)
      {
         eDBArea type = area.AreaType;
         // Only the header area without distribution and the extended area are accepted, and an
         // existing one of the same type is replaced. Any other area type is ignored.
         if (type == eDBArea.HEADER_NO_DISTRIBUTION_AREA ||
             type == eDBArea.EXTENDED_AREA)
         {
            if (m_Areas.ContainsKey(type))
               m_Areas[type] = area;
            else
               m_Areas.Add(type, area);
         }
      }

      public override void SetTable(IDBTable table)
      {
         // Base routing runs first, and substitution tables are then also set into the extended
         // area.
         base.SetTable(table);
         switch (table.TableType.Type)
         {
            case eDBTable.ORIGINAL_SUBSTITUTION_TABLE:
            case eDBTable.SUBSTITUE_A_TABLE:
            case eDBTable.SUBSTITUE_O_TABLE:
               this.GetArea(eDBArea.EXTENDED_AREA).SetTable(table);
               break;

            default:
               break;
         }
      }

      protected override void CalculatePointers(DBPointersTable pointers)
      {
         // The extended area pointer is added after all base pointers.
         base.CalculatePointers(pointers);
         pointers.AddExtendedAreaPointer(this.GetArea(eDBArea.EXTENDED_AREA));
      }

      protected override void CreateSpecialArea()
      {
         m_Areas.Add(eDBArea.EXTENDED_AREA, new DBArea(eDBArea.EXTENDED_AREA, true));
      }

   }
}
