using System;
using System.Xml;
using JALBERIO.FX.Devices.Gateway;
using System.Linq;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;

namespace ApdGatewayConverter
{
   /// <summary>
   /// Builds a GatewayDevice from the object nodes gathered for one device, reading attribute
   /// definitions from the device-definition files under the gateway objects folder and from
   /// GatewayInfo.xml.
   /// </summary>
   public class GatewayConverter
    {
       //Nei file .apd xml
       private const string N2DEV_XML = "O_gateway_id/N2Devices";
       private const string NAME_NODE = "UserName";
       private const string ADDRESS_NODE = "Address";
       private const string POINTS_NODE = "N2Objects";
       private const string ATT_NODE = "N2Points";
       private const string DIR_NODE = "Direction";
       private const string ITEM_TYPE = "ItemType";
       private const string OBJ_NUM = "ItemNumber";
       private const string ATT_ID = "AttributeNumber";
       private const string ATT_ENABLE = "Enable";
       private const string BIND_DIR = "Direction";
       private const string BIND_MODE = "Mode";

       DeviceTypes DTprotocol;
       private XmlDocument MappingDoc = new XmlDocument();
       private GatewayDevice Gateway = null;
       private XmlDocument xmlDoc;

       private string _gwpath;
       private string _devType;
       private string _path;
       private string _skey;
       private int _ObjIndex;

       public GatewayConverter(string path) 
       {
           DBConnections DBConn = new DBConnections(path);
            _path = path;
            // All definition files (DX-9100.xml, TC-9100.xml, N2Open.xml, GatewayInfo.xml) are
            // loaded relative to this folder.
            _gwpath = DBConn.ObjectsPath + "\\O_gateway_id";
       }

       public GatewayDevice ReadOldGatewayDevice(DeviceConvert device, int iGwDevIndex)
       {
           GatewayPointCollection points = new GatewayPointCollection();
           XmlNode gwpoints,infoPoints;
           string type = null;

           //Get device info
           xmlDoc = new XmlDocument();

           // Any protocol text other than "N2Open" is taken as a SYS600 device, and the text
           // itself becomes the device type that selects its definition file.
           if (device.DeviceProtocol == "N2Open")
               DTprotocol = DeviceTypes.N2Open;
           else
           {
               DTprotocol = DeviceTypes.Sys91;
               type = device.DeviceProtocol;
           }

           // The key "Gw" plus the index must match the DevKey written into the rewritten gateway
           // objects, so the caller passes the same index sequence.
           Gateway = new GatewayDevice(DTprotocol, "Gw" + iGwDevIndex, device.DeviceName);
           Gateway.Address = device.DeviceAddr;
           if (type != null)
           {
               // The database knows the device ("DX-9100") by its subtype ("DX").
               Gateway.DevSubType = type.Substring(0, 2);
               _devType = type;
           }

           //Get points info  
           _ObjIndex = 0;
            foreach (XmlNode _object in device.ObjectNodes)
            {
                infoPoints = _object;
                gwpoints = infoPoints.SelectSingleNode(POINTS_NODE);

                // Throws if an object node has no N2Objects child, since gwpoints is used without
                // a null check.
                foreach (XmlNode point in gwpoints.ChildNodes)
                {
                    points.Add(_createPoint(point, _ObjIndex));
                }
                _ObjIndex++;
            }

            Gateway.Points = points;
            return Gateway;
        }

        /// <summary>
        /// One point per N2Objects child; its UserName is used as both key and name.
        /// </summary>
        private GatewayPoint _createPoint(XmlNode xmlPoint, int objIndex)
        {
            GatewayPointCollection collection = new GatewayPointCollection();
            GatewayPoint point;
            string original_key = xmlPoint.SelectSingleNode(NAME_NODE).InnerText;

            point = new GatewayPoint(Gateway, original_key ,original_key);
            _createAttribute(point,xmlPoint,objIndex);
            return point;
        }

        private void _createAttribute(GatewayPoint GwPoint, XmlNode xmlPoint, int objIndex)
        {
            GatewayDeviceAttributeCollection collection = new GatewayDeviceAttributeCollection();
            GatewayDeviceAttribute newAtt = null;
            XmlNode atts;
            string portname, moduleName,ItemReference,dir,mode, itemtype = "",ItemID="";

            // Every attribute of points from the same object shares this key, e.g. object index 2
            // gives "GWO2".
            _skey = "GWO" + objIndex.ToString();

            moduleName = GwPoint.Name;
            atts = xmlPoint.SelectSingleNode(ATT_NODE);

            foreach (XmlNode xmlPort in atts.ChildNodes)
            {
                portname = xmlPort.SelectSingleNode(NAME_NODE).InnerText;
                itemtype = xmlPort.SelectSingleNode(ITEM_TYPE).InnerText;
                ItemReference = xmlPort.SelectSingleNode(ATT_ID).InnerText;
                ItemID = xmlPort.SelectSingleNode(OBJ_NUM).InnerText;
                dir = xmlPort.SelectSingleNode(DIR_NODE).InnerText;
                mode = xmlPort.SelectSingleNode(BIND_MODE).InnerText;

                // For SYS600 the item number and attribute number are each formatted as at least
                // two hex digits and joined, e.g. 1 and 26 give "01" + "1A" = "011A". This
                // combined address is then split back into module base and offset.
                if (DTprotocol == DeviceTypes.Sys91)
                {
                    string bk, mp, ID;
                    bk = String.Format("{0:X2}", Int64.Parse(ItemID));
                    mp = String.Format("{0:X2}", Int64.Parse(ItemReference));
                    ID = bk + mp;

                    newAtt = GetSys91Attribute(GwPoint, portname,moduleName,ID ,_devType );
                    // ItemID is replaced by the address minus the attribute offset, so the point
                    // is updated with that base rather than the raw item number.
                    ItemID = _getPointAddr(ID, newAtt.AttributeNumber);
                }
                else
                {
                    newAtt = GetN2Attribute(GwPoint, portname, itemtype, ItemReference, ItemID);
                }


                // Only enabled ports get binding selections; the mode value is 1-based, so "1"
                // selects the first mode. Direction "20" selects the read (output) binding and "10"
                // the override (input) binding; any other direction leaves all bindings unselected.
                if (xmlPort.SelectSingleNode(ATT_ENABLE).InnerText == "1")
                {
                    newAtt.Selected = true;
                    // The attribute refers to the object it came from, numbered from 1 on the device.
                    newAtt.GatewayObjectID = objIndex + 1;

                    // A mode of 0 or one past the mode count throws when the mode is picked.
                    int index = Convert.ToInt16(mode) - 1;
                    switch (dir)
                    {
                        case "20":
                            newAtt.Bindings.GetItem(BindingTypes.Output).Selected = true;
                            newAtt.Bindings.GetItem(BindingTypes.Output).IOMode = ReadModes.GetInstance().ElementAt(index);
                            break;
                        case "10":
                            newAtt.Bindings.GetItem(BindingTypes.Input).Selected = true;
                            newAtt.Bindings.GetItem(BindingTypes.Input).IOMode = WriteModes.GetInstance().ElementAt(index);
                            break;
                    }
                }
                else
                    newAtt.Selected = false;
               
                //Aggiunge l'attributo alla collection
                collection.Add(newAtt);

            }

            // Only the last port's ItemID and item type reach UpdatePoint, so all ports of one
            // point are expected to share them; with no ports both stay empty strings.
            GwPoint.UpdatePoint(ItemID, itemtype);
            GwPoint.Attributes = collection;
        }

        /// <summary>
        /// Returns null when the module's type id has no ModuleType entry; the caller then
        /// dereferences the result, so a missing type stops the conversion.
        /// </summary>
        private GatewayDeviceAttribute GetSys91Attribute(GatewayPoint GwPoint, string attName, string moduleName, string ItemReference,string device)
        {
            GatewayDeviceAttribute newatt=null;
            string binding, modAdr,attAdr;
            XmlNode mapping,att;
            XmlDocument dev = new XmlDocument();
            string AttDescr = null;
            string BDescr = null;

            // Both files are reloaded on every attribute, so each call sees the current file
            // contents.
            dev.Load(_gwpath + "\\" + device + ".xml");
            MappingDoc.Load(_gwpath + "\\GatewayInfo.xml");

            // Selezione del device in base al mudulo selezionato. La seguente query permette di ottenere
            // l'indirizzo della device di cui il modulo fa parte.
            string query = string.Format("//Device/Modules/Module[@ShortName=\"{0}\"]",moduleName);
            XmlNode mDevice = dev.SelectSingleNode(query);
            modAdr = mDevice.Attributes["BaseAddress"].Value;

            //Query permette l'individuazione del tipo di modulo
            query = string.Format("//Device/ModuleTypes/ModuleType[@Id=\"{0}\"]", mDevice.Attributes["TypeId"].Value);
            XmlNode type = dev.SelectSingleNode(query);

            if (type != null)
            {
                // Offset is the address minus the module base address, e.g. "0026" (38) with base
                // "32" gives "6", the form of the Offset attributes in the definition file.
                attAdr = _getAttNumber(ItemReference, modAdr);

                //Nuova query per la selezione dell'attributo nel Modulo di interesse
                string attr = string.Format("Attribute[@Offset=\"{0}\"]", attAdr);
                att = type.SelectSingleNode(attr);
                AttDescr = att.Attributes["Description"].Value;

                newatt = new GatewayDeviceAttribute(GwPoint, AttDescr, attName);

                if (att.Attributes["Selected"] != null)
                {
                    newatt.Selected = true;
                }

                newatt.AttributeNumber = attAdr;

                //Estrae le info del mapping necessarie per proporre SNVTcompatibili
                query = string.Format("//GatewayInfo/Mappings/Mapping[@ID=\"{0}\"]", att.Attributes["MappingID"].Value);
                mapping = MappingDoc.SelectSingleNode(query);
                if (mapping.Attributes["SNVTCompatibilityList"] != null)
                {
                    newatt.SNVTCompatibleList = mapping.Attributes["SNVTCompatibilityList"].Value;
                }
                else
                {
                    newatt.SNVTCompatibleList = "";
                }

                if (mapping.Attributes["SNVTType"] != null)
                {
                    newatt.SNVTType = mapping.Attributes["SNVTType"].Value;
                }
                else
                {
                    newatt.SNVTType = "";
                }

                BDescr = "";
                // R maps to binding "1" and W to "2"; any other type leaves the first field empty,
                // giving a reference such as ",32,6".
                switch (att.Attributes[ITEM_TYPE].Value)
                {
                    case "R":
                        BDescr = "1";
                        break;
                    case "W":
                        BDescr = "2";
                        break;
                    default:break;
                }
                binding = BDescr + "," + modAdr + "," + attAdr;

                newatt.Bindings = CreateBindings(newatt, att.Attributes["BindingID"].Value, binding);              
            }

            return newatt;
        }

        private string _getAttNumber(string ItemReference, string ModAdr)
        {
            int Inumber, IModAdr,AttOffset;
            // The address is hex without a prefix, the module base decimal as in the database.
            Inumber = Int32.Parse(ItemReference, System.Globalization.NumberStyles.AllowHexSpecifier);
            IModAdr = Int32.Parse(ModAdr);
            AttOffset = Inumber - IModAdr;
            return AttOffset.ToString();
        }
        private string _getPointAddr(string RefAddress, string AttOffset)
        {
            int IDAdr = Int32.Parse(RefAddress, System.Globalization.NumberStyles.AllowHexSpecifier);
            
            int IAttOffset;
            IAttOffset = Int32.Parse(AttOffset);
            int Ptaddr;
            Ptaddr = IDAdr - IAttOffset;
            // Gives the module base back as the database writes it, e.g. "0026" minus offset "6"
            // gives "32".
            return Ptaddr.ToString();
        }
        /// <summary>
        /// Returns null when the region is not found, with the same effect on the caller as the
        /// SYS600 lookup.
        /// </summary>
        private GatewayDeviceAttribute GetN2Attribute(GatewayPoint GwPoint, string moduleName,string PointId,string attNum, string objNum)
        {
            GatewayDeviceAttribute newatt = null;
            string binding;
            XmlNode mapping,att;
            XmlDocument dev = new XmlDocument();

            dev.Load(_gwpath + "\\N2Open.xml");
            MappingDoc.Load(_gwpath + "\\GatewayInfo.xml");

            // Selezione del Region in base al mudulo selezionato. La seguente query permette di ottenere
            // gli attributi del mappings del Region di interesse.
            string query = string.Format("//N2Open/Regions/Region[@ID=\"{0}\"]",PointId); 
            XmlNode region = dev.SelectSingleNode(query);
            
            if (region != null)
            {
                //Nuova query per la selezione dell'attributo nel Modulo di interesse
                string attr = string.Format("Attributes/Attribute[@ID=\"{0}\"]",attNum);
                att = region.SelectSingleNode(attr);
                newatt = new GatewayDeviceAttribute(GwPoint, att.Attributes["Description"].Value, moduleName);

                // imposta N.Attributo e il N.item+item type 
                newatt.AttributeNumber = attNum;
                //Estrae le info del mapping necessarie per proporre SNVTcompatibili
                query = string.Format("//GatewayInfo/Mappings/Mapping[@ID=\"{0}\"]", att.Attributes["MappingID"].Value);
                mapping = MappingDoc.SelectSingleNode(query);
                if (mapping.Attributes["SNVTCompatibilityList"] != null)
                {
                    newatt.SNVTCompatibleList = mapping.Attributes["SNVTCompatibilityList"].Value;
                }
                else
                {
                    newatt.SNVTCompatibleList = "";
                }

                if (mapping.Attributes["SNVTType"] != null)
                {
                    newatt.SNVTType = mapping.Attributes["SNVTType"].Value;
                }
                else
                {
                    newatt.SNVTType = "";
                }

                // The binding reference for N2 is item type, object number and attribute number,
                // joined by commas.
                binding = PointId + "," + objNum + "," + attNum;
                newatt.Bindings = CreateBindings(newatt, att.Attributes["BindingID"].Value, binding);                
            }
            
            return newatt;
        }

        private GwAttributeBindingCollection CreateBindings(GatewayDeviceAttribute oGwAttribute, string BindingID,string reference)
        {
            GwAttributeBinding binging;
            GwAttributeBindingCollection retVal = new GwAttributeBindingCollection();

            // The attribute's binding lists what it can be bound as: IN (written to the device),
            // OUT (read from it), ATT (written once at init).
            string x = string.Format("//GatewayInfo/Bindings/Binding[@ID=\"{0}\"]/BindType", BindingID);
            foreach (XmlNode bind in MappingDoc.SelectNodes(x))
            {
                binging = new GwAttributeBinding(oGwAttribute, bind.Attributes["ID"].Value, false, _path);
                binging.Reference = reference;

                // Each binding starts with its default mode and command (Read with fast poll, Write
                // on init); the one written to the device writes by override.
                if (binging.BindTypeEnum == BindingTypes.Input)
                    binging.N2Cmd = N2Commands.GetInstance().GetItem(N2Commands.K_OVERRIDE_CMD_ID);

                retVal.Add(binging);
            }

            return retVal;
        }
    }
}
