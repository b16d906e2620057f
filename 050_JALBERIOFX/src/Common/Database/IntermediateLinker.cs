/*
 * Lays out the export of an intermediate database as an XML Export element: one header node and
 * ten numbered sections, each naming an area and the tables to read from it. The first seven
 * entries read the header area without distribution data. The eighth reads the extended area's
 * header identifier table, and the last three name the extended sub-areas with no specific table.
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
   public class IntermediateLinker : Linker
   {
      #region constructor

      public IntermediateLinker(FwDatabase db)
         : base(db)
      { }

      #endregion

      #region public methods

      public override XmlNode Link()
      {
         XmlDocument doc = new XmlDocument();
         // The element is created by a new XmlDocument and returned without being appended to it.
         // A caller that inserts it into another document must import it first.
         XmlNode export = doc.CreateNode(XmlNodeType.Element, "Export", "");


         AddInnerNode(doc, export, "Header", "Header of Application", 1, eDBArea.HEADER_NO_DISTRIBUTION_AREA, new eDBTable[] { eDBTable.HEADER_IDENTIFIER_TABLE, eDBTable.Pointers });
         AddInnerNode(doc, export, "Section", "Objects Table", 2, eDBArea.HEADER_NO_DISTRIBUTION_AREA, eDBTable.Objects);
         AddInnerNode(doc, export, "Section", "NV Definition Table", 3, eDBArea.HEADER_NO_DISTRIBUTION_AREA, eDBTable.NV);
         AddInnerNode(doc, export, "Section", "CP Definition Table", 4, eDBArea.HEADER_NO_DISTRIBUTION_AREA, eDBTable.CP);
         AddInnerNode(doc, export, "Section", "N2 Points Table", 5, eDBArea.HEADER_NO_DISTRIBUTION_AREA, eDBTable.N2);
         AddInnerNode(doc, export, "Section", "LON Table", 6, eDBArea.HEADER_NO_DISTRIBUTION_AREA, eDBTable.LON);
         AddInnerNode(doc, export, "Section", "CP Values Table", 7, eDBArea.HEADER_NO_DISTRIBUTION_AREA, eDBTable.CPValues);

         AddInnerNode(doc, export, "Section", "ExtendedArea", 8, eDBArea.EXTENDED_AREA, eDBTable.HEADER_IDENTIFIER_TABLE);

         // These sub-areas sit inside EXTENDED_AREA, which FwIntermediateDatabase.GetHexValue
         // resolves by a nested lookup.
         AddInnerNode(doc, export, "Section", "GlobalDescriptorsArea", 9, eDBArea.EXTENDED_DESCRIPTORS_AREA, eDBTable.NONE);
         AddInnerNode(doc, export, "Section", "GlobalFixedArea", 10, eDBArea.EXTENDED_FIXED_AREA, eDBTable.NONE);
         AddInnerNode(doc, export, "Section", "GlobalVariableArea", 11, eDBArea.EXTENDED_VARIABLE_AREA, eDBTable.NONE);
         return export;
      }
      #endregion

   }
}
