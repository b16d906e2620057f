/*
 * Supplies an ObjectManipulator whose constructor hands all five arguments unchanged to the base
 * class, and whose manipulation step does nothing.
 */
using System.Xml.XPath;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common;
using System.Xml.Serialization;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{
   public class NOPManipulator : ObjectManipulator
   {
      public NOPManipulator(eManipulationModes mode, JALBERIO.Common.Macro.IContainerElement oContainer, JALBERIO.Common.Objects.IAppObject oAppObject, JALBERIO.Common.Items.IObjectItem oObjItem, ElementExtractionInfo oInfo)
         : base(mode, oContainer, oAppObject, oObjItem, oInfo)
      {
      }

      /// <summary>
      /// The body is empty and does not call base.Manipulate, so calling it changes nothing.
      /// </summary>
      public override void Manipulate()
      {
      }
   }
}
