/*
 * Lays out the export of a standalone database as an XML Export element: one header node and six
 * sections, all read from the main database area. A display node is added as the eighth entry only
 * when the database has a display area that holds bytes.
 */
using System.Xml;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Converters;


namespace JALBERIO.FX.Common.Database
{
   public class StandaloneLinker : Linker
   {
      #region constructor

      public StandaloneLinker(FwDatabase db)
         : base(db)
      { }

      #endregion

      #region public methods

      public override XmlNode Link()
      {
         XmlDocument doc = new XmlDocument();
         // The returned element belongs to this new XmlDocument but is not appended to it.
         XmlNode export = doc.CreateNode(XmlNodeType.Element, "Export", "");


         AddInnerNode(doc, export, "Header", "Header of Application", 1, eDBArea.MainDB, new eDBTable[] { eDBTable.Header, eDBTable.Pointers });
         AddInnerNode(doc, export, "Section", "Objects Table", 2, eDBArea.MainDB, eDBTable.Objects);
         AddInnerNode(doc, export, "Section", "NV Definition Table", 3, eDBArea.MainDB, eDBTable.NV);
         AddInnerNode(doc, export, "Section", "CP Definition Table", 4, eDBArea.MainDB, eDBTable.CP);
         AddInnerNode(doc, export, "Section", "N2 Points Table", 5, eDBArea.MainDB, eDBTable.N2);
         AddInnerNode(doc, export, "Section", "LON Table", 6, eDBArea.MainDB, eDBTable.LON);
         AddInnerNode(doc, export, "Section", "CP Values Table", 7, eDBArea.MainDB, eDBTable.CPValues);

         IDBArea area = m_Db.GetArea(eDBArea.DisplayDB);
         // A missing display area, or one of size 0, omits the Display node, so the export then
         // ends at section 7.
         if (area != null && area.GetSize() > 0)
         {
            AddInnerNode(doc, export, "Display", "Display", 8, eDBArea.DisplayDB, eDBTable.DisplaySchneider);
         }
         return export;
      }
      #endregion

   }
}
