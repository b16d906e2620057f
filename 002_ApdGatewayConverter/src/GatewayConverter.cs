using System;
using System.Xml;
using JALBERIO.FX.Devices.Gateway;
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

       DeviceType DTprotocol;
       private XmlDocument MappingDoc = new XmlDocument();
       private GatewayDevice Gateway = null;
       private XmlDocument xmlDoc;

       private string _gwpath;
       private string _path;
       private string _skey;
       private int _ObjIndex;

       public GatewayConverter(string path) 
       {
           DBConnections DBConn = new DBConnections(path);
            _path = path;
            // All definition files (System91, N2Open.xml, GatewayInfo.xml) are loaded relative to
            // this folder.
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
           // itself becomes the device type that selects the System91 definition file.
           if (device.DeviceProtocol == "N2Open")
               DTprotocol = DeviceType.N2Open;
           else
           {
               DTprotocol = DeviceType.SYS600;
               type = device.DeviceProtocol;
           }

           // The key "Gw" plus the index must match the DevKey written into the rewritten gateway
           // objects, so the caller passes the same index sequence.
           Gateway = new GatewayDevice(DTprotocol, "Gw" + iGwDevIndex, device.DeviceName);
           Gateway.Address = device.DeviceAddr;
           if (type != null)
           {
               Gateway.DevType = type;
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

            point = new GatewayPoint( original_key ,original_key);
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
                if (DTprotocol == DeviceType.SYS600)
                {
                    string bk, mp, ID;
                    bk = String.Format("{0:X2}", Int64.Parse(ItemID));
                    mp = String.Format("{0:X2}", Int64.Parse(ItemReference));
                    ID = bk + mp;

                    newAtt = GetSys91Attribute(portname,moduleName,ID ,Gateway.DevType );
                    // ItemID is replaced by the address minus the attribute offset, so the point
                    // is updated with that base rather than the raw item number.
                    ItemID = _getPointAddr(ID, newAtt.AttributeNumber);
                }
                else
                {
                    newAtt = GetN2Attribute(portname, itemtype, ItemReference, ItemID);
                }


                // Only enabled ports get binding selections; the mode value is 1-based, so "1"
                // selects OptionModes[0]. Direction "20" selects the Read binding and "10" the
                // Override binding; any other direction leaves all bindings unselected.
                if (xmlPort.SelectSingleNode(ATT_ENABLE).InnerText == "1")
                {
                    newAtt.selected = true;
                    newAtt.ReferedObjectKey = _skey;

                    // A mode of 0 or one past the option count throws when indexing OptionModes.
                    int index = Convert.ToInt16(mode) - 1;
                    switch (dir)
                    {
                        case "20":
                            newAtt.Bindings.GetItem(BindingType.Read.ToString()).Selected = true;
                            newAtt.Bindings.GetItem(BindingType.Read.ToString()).ModeValue = newAtt.Bindings.GetItem(BindingType.Read.ToString()).OptionModes[index].Name;
                            break;
                        case "10":
                            newAtt.Bindings.GetItem(BindingType.Override.ToString()).Selected = true;
                            newAtt.Bindings.GetItem(BindingType.Override.ToString()).ModeValue = newAtt.Bindings.GetItem(BindingType.Override.ToString()).OptionModes[index].Name;
                            break;
                    }
                }
                else
                    newAtt.selected = false;
               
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
        private GatewayDeviceAttribute GetSys91Attribute(string attName, string moduleName, string ItemReference,string device)
        {
            GatewayDeviceAttribute newatt=null;
            string binding, modAdr,attAdr;
            XmlNode mapping,att;
            XmlDocument dev = new XmlDocument();
            string AttDescr = null;
            string BDescr = null;

            // Both files are reloaded on every attribute, so each call sees the current file
            // contents.
            dev.Load(_gwpath + "\\System91\\" + device + ".xml");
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
                // Offset is the hex address minus the module base address, e.g. "011A" with base
                // "0110" gives "0A". It is formatted with two digits to match the Offset
                // attributes in the definition file.
                attAdr = _getAttNumber(ItemReference, modAdr);

                //Nuova query per la selezione dell'attributo nel Modulo di interesse
                string attr = string.Format("Attribute[@Offset=\"{0}\"]", attAdr);
                att = type.SelectSingleNode(attr);
                AttDescr = att.Attributes["Description"].Value;

                newatt = new GatewayDeviceAttribute(AttDescr, attName);

                if (att.Attributes["Selected"] != null)
                {
                    newatt.selected = true;
                }

                newatt.AttributeNumber = attAdr;

                //Estrae le info del mapping necessarie per proporre SNVTcompatibili
                query = string.Format("//GatewayInfo/MappingInfo/Mapping[@ID=\"{0}\"]", att.Attributes["MappingId"].Value);
                mapping = MappingDoc.SelectSingleNode(query);
                if (mapping.Attributes["SNVTList"] != null)
                {
                    newatt.CompatibleList = mapping.Attributes["SNVTList"].Value;
                }
                else
                {
                    newatt.CompatibleList = "";
                }

                if (mapping.Attributes["SNVT"] != null)
                {
                    newatt.Type = mapping.Attributes["SNVT"].Value;
                }
                else
                {
                    newatt.Type = "";
                }

                BDescr = "";
                // R maps to binding "1" and W to "2"; any other type leaves the first field empty,
                // giving a reference such as ",0110,0A".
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

                newatt.Bindings = CreateBindings(att.Attributes["MappingId"].Value, binding);              
            }

            return newatt;
        }

        private string _getAttNumber(string ItemReference, string ModAdr)
        {
            int Inumber, IModAdr,AttOffset;
            // Both inputs are parsed as hex without a prefix; a negative result would be formatted
            // as eight hex digits rather than two.
            Inumber = Int32.Parse(ItemReference, System.Globalization.NumberStyles.AllowHexSpecifier);
            IModAdr = Int32.Parse(ModAdr, System.Globalization.NumberStyles.AllowHexSpecifier);
            AttOffset = Inumber - IModAdr;
            return String.Format("{0:X2}", AttOffset);
        }
        private string _getPointAddr(string RefAddress, string AttOffset)
        {
            int IDAdr = Int32.Parse(RefAddress, System.Globalization.NumberStyles.AllowHexSpecifier);
            
            int IAttOffset;
            IAttOffset = Int32.Parse(AttOffset, System.Globalization.NumberStyles.AllowHexSpecifier);
            int Ptaddr;
            Ptaddr = IDAdr - IAttOffset;
            // Gives the module base back as four hex digits, e.g. "011A" minus offset "0A" gives
            // "0110".
            return String.Format("{0:X4}", Ptaddr);
        }
        /// <summary>
        /// Returns null when the region is not found, with the same effect on the caller as the
        /// SYS600 lookup.
        /// </summary>
        private GatewayDeviceAttribute GetN2Attribute(string moduleName,string PointId,string attNum, string objNum)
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
                newatt = new GatewayDeviceAttribute(att.Attributes["Description"].Value, moduleName);

                // imposta N.Attributo e il N.item+item type 
                newatt.AttributeNumber = attNum;
                //Estrae le info del mapping necessarie per proporre SNVTcompatibili
                query = string.Format("//GatewayInfo/MappingInfo/Mapping[@ID=\"{0}\"]", att.Attributes["MappingInfo"].Value);
                mapping = MappingDoc.SelectSingleNode(query);
                if (mapping.Attributes["SNVTList"] != null)
                {
                    newatt.CompatibleList = mapping.Attributes["SNVTList"].Value;
                }
                else
                {
                    newatt.CompatibleList = "";
                }

                if (mapping.Attributes["SNVT"] != null)
                {
                    newatt.Type = mapping.Attributes["SNVT"].Value;
                }
                else
                {
                    newatt.Type = "";
                }

                // The binding reference for N2 is item type, object number and attribute number,
                // joined by commas.
                binding = PointId + "," + objNum + "," + attNum;
                newatt.Bindings = CreateBindings(att.Attributes["MappingInfo"].Value, binding);                
            }
            
            return newatt;
        }

        private GwAttributeBindingCollection CreateBindings(string MappingID,string reference)
        {
            string[] modes;
            GwAttributeBinding binging;
            GwAttributeBindingCollection retVal = new GwAttributeBindingCollection();
            XmlNode bind, b_modes, b_mapping;
            BindingType type=BindingType.Override;
            string protocol;
            string x=""; 


            string q = string.Format("//GatewayInfo/MappingInfo/Mapping[@ID=\"{0}\"]",MappingID);
            b_mapping = MappingDoc.SelectSingleNode(q);

            string bindcomb = b_mapping.Attributes["BindingCombination"].Value;

            // At most three entries are taken; with a limit of 3 any further commas stay inside
            // the third entry, which then matches no case.
            foreach (string binding in bindcomb.Split(new char[] { ',' }, 3))
            {
                // An id other than 0 to 4 keeps the type from the previous entry, or Override for
                // the first.
                switch (binding)
                {
                    case "0":type = BindingType.Override; break;
                    case "1":type = BindingType.Read; break;
                    case "2":type =BindingType.Write; break;
                    case "3":type =BindingType.Override; break;
                    case "4":type =BindingType.Override; break;
                }
               
                x = string.Format("//GatewayInfo/Bindings/Binding[@Id=\"{0}\"]",binding);
                // Each binding id must exist under GatewayInfo/Bindings or the Protocol lookup
                // throws.
                bind = MappingDoc.SelectSingleNode(x);
                protocol = bind.Attributes["Protocol"].Value;
                b_modes = bind.SelectSingleNode("Modes");

                binging = new GwAttributeBinding(binding, false,_path);
                binging.Reference = reference;
                
                // Default protocol and mode labels are set here; the converter overwrites the mode
                // for selected bindings with the option from the old file.
                switch (type)
                {
                    case BindingType.Override :
                        binging.ProtocolValue = "Override";
                        binging.ModeValue = "Cov Writing";
                        break;
                    case BindingType.Read :
                        binging.ProtocolValue = "Read";
                        binging.ModeValue = "Fast Poll";
                        break;
                    case BindingType.Write :
                        binging.ProtocolValue = "Write";
                        binging.ModeValue = "On Init";
                        break;
                }
                
                retVal.Add(binging);
            }

            return retVal;
        }
    }
}
