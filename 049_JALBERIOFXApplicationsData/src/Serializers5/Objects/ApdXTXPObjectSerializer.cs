/*
 * Extends the app-object serializer for XT/XP objects by adding a "Modules" element with one child
 * per expansion module, named by the module's Name. Inside each module, every input point becomes
 * an "AI" or "DI" element and every output point an "AO" or "DO" element, depending on whether its
 * point type is Analog. pSavePoint then writes the attributes that belong to that kind of point.
 * Each attribute is read through GetPointAttribute and written as its value converted with
 * ToSingle and then to text.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Devices;

using JALBERIO.Utilities.Xml;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5.Objects
{
    #region "APD::XT/XP Object Serializer"

    public class ApdXTXPObjectSerializer :  ApdAppObjectSerializer
    {
        public override XmlElement Serialize(XmlDocument destDoc,JALBERIO.Common.Macro.IApplicationElement oElement)
        {
            XmlElement appObj = base.Serialize(destDoc,oElement);
            // The element must be an IXtXpObject. Otherwise oXpXt is null and reading ExpModules
            // throws NullReferenceException.
            IXtXpObject oXpXt = oElement as IXtXpObject;

            XmlElement oAllModules = XmlUtility.AddNode(destDoc, appObj, "Modules");

            // Modules
            foreach(IXPModule oModule in oXpXt.ExpModules)
            {
                XmlElement oModuleEl = XmlUtility.AddNode(destDoc, oAllModules, oModule.Name);                       

                // Points
                string sKey, sNodeName;
                // Within a module, all input points are written before all output points, each
                // group in collection order.
                foreach(IXPPoint oPoint in oModule.XPInputPoints)
                {
                    // Create Input
                    sKey = (oPoint.PointType == eChannelType.Analog) ? "A" : "D";
                    sNodeName = sKey + "I";
                    XmlElement oPointEl = XmlUtility.AddNode(destDoc, oModuleEl, sNodeName);

                    pSavePoint(destDoc, oPointEl, sNodeName, oPoint);                   
                }

                // Create Outputs
                foreach(IXPPoint oPoint in oModule.XPOutputPoints)
                {
                    sKey = (oPoint.PointType == eChannelType.Analog) ? "A" : "D";
                    sNodeName = sKey + "O";
                    XmlElement oPointEl = XmlUtility.AddNode(destDoc, oModuleEl, sNodeName);
                    pSavePoint(destDoc, oPointEl, sNodeName, oPoint);                                    
                }
            }

            return appObj;
        }

        /// <summary>
        /// sPointKey is one of the four names built in Serialize, and any other string writes
        /// nothing. Values go through ToSingle and then ToString, so a whole-number code appears as
        /// "3", and fractions follow the current culture's format.
        /// </summary>
        private void pSavePoint(XmlDocument destDoc, XmlElement oPointEl, string sPointKey, IXPPoint oPoint)
        {
            switch(sPointKey)
            {
                case "AI":
                // Analog inputs carry twelve child values, always in this fixed order.
                JALBERIO.Utilities.Xml.XmlUtility.AddNode(destDoc, oPointEl, "SensorType", oPoint.GetPointAttribute(eXPPointAttribute.SensorType).Value.ToSingle().ToString()); // Attribute 1
                XmlUtility.AddNode(destDoc, oPointEl, "Suppression", oPoint.GetPointAttribute(eXPPointAttribute.Suppression).Value.ToSingle().ToString());  // Attribute 2
                XmlUtility.AddNode(destDoc, oPointEl, "Range", oPoint.GetPointAttribute(eXPPointAttribute.Range).Value.ToSingle().ToString());              // Attribute 3
                XmlUtility.AddNode(destDoc, oPointEl, "Alarm", oPoint.GetPointAttribute(eXPPointAttribute.Alarm).Value.ToSingle().ToString());              // Attribute 4
                XmlUtility.AddNode(destDoc, oPointEl, "Square_root", oPoint.GetPointAttribute(eXPPointAttribute.Sqrt).Value.ToSingle().ToString());      // Attribute 5
                XmlUtility.AddNode(destDoc, oPointEl, "Unit_of_measure", oPoint.GetPointAttribute(eXPPointAttribute.UOM).Value.ToSingle().ToString());      // Attribute 6
                XmlUtility.AddNode(destDoc, oPointEl, "High_Range", oPoint.GetPointAttribute(eXPPointAttribute.High_Range).Value.ToSingle().ToString());       // Attribute 7
                XmlUtility.AddNode(destDoc, oPointEl, "Low_Range", oPoint.GetPointAttribute(eXPPointAttribute.Low_Range).Value.ToSingle().ToString());          // Attribute 8
                XmlUtility.AddNode(destDoc, oPointEl, "High_Alarm_Limit", oPoint.GetPointAttribute(eXPPointAttribute.HighLimit).Value.ToSingle().ToString());    // Attribute 9
                XmlUtility.AddNode(destDoc, oPointEl, "Low_Alarm_Limit", oPoint.GetPointAttribute(eXPPointAttribute.LowLimit).Value.ToSingle().ToString());       // Attribute 10
                XmlUtility.AddNode(destDoc, oPointEl, "Diff_Alarm_Limit", oPoint.GetPointAttribute(eXPPointAttribute.Deadband).Value.ToSingle().ToString());      // Attribute 11
                XmlUtility.AddNode(destDoc, oPointEl, "Filter_Constant", oPoint.GetPointAttribute(eXPPointAttribute.Filter).Value.ToSingle().ToString());       // Attribute 12
                return;

                // Analog outputs carry only the Type attribute.
                case "AO":       
                // Type
                XmlUtility.AddNode(destDoc, oPointEl, "Type", oPoint.GetPointAttribute(eXPPointAttribute.Type).Value.ToSingle().ToString());      
                return;

                // Digital inputs and digital outputs both carry only the Contact attribute,
                // written under the name ContactType.
                case "DI":
                XmlUtility.AddNode(destDoc, oPointEl, "ContactType", oPoint.GetPointAttribute(eXPPointAttribute.Contact).Value.ToSingle().ToString());      
                return;

                case "DO":   
                XmlUtility.AddNode(destDoc, oPointEl, "ContactType", oPoint.GetPointAttribute(eXPPointAttribute.Contact).Value.ToSingle().ToString());      
                return;
            }
        }
    }
    #endregion
}
