using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Xml.XPath;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using ByteArray = JALBERIO.FX.Common.Database.DBTable.ByteArray;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Objetcs
{
    /// <summary>
    /// Compila il DDB e il CDB di un oggetto di tipo N2.
    /// </summary>
    public abstract class N2ObjectCompiler : ObjectCompiler
    {
        // questa costante è la dimensione di attibuti aggiuntivi informativi dello stato dei sensori KNX ( Bus Status ) ,
        // il numero di allarmi attivi ( Alarm active count ) e
        // il numero di allarmi attivi anche se non riconosciuti ( Alarm Unacked Count ).
        protected const int  DIM_SNSR_GNRL_CONF_SIZE = 14;
        protected const int DIM_DEV_SIZE = 5;
        protected const int DEVICES_INFO = 6;
        protected const int DDB_HEAD_FIX = 6;
        protected const int DIM_SNSR_INP_SIZE = 8;
        protected const int DIM_SNSR_OUT_SIZE = 5;
        protected const int DIM_SNSR_ATT_HEADER_SIZE = 4;
        protected const byte N2_OPEN_PROTOCOL = 0x01;
        protected const byte N2_ATTRIBUTE_VALUE = 0x02;
        protected const int DIM_HEADER_SIZE = 7;                    // Dimensione Header CDB Attribute di Gateway OL
        protected DBConnections m_Db;

        /// <summary>
        /// Questa classe implementa una struttura utilizzata come informazioni da inserire
        /// nella compilazione dell'oggetto N2
        /// </summary>
        public class N2ObjectInfo
        {
            /// <summary>
            /// Il numero di dispositivi collegati all'oggetto.
            /// </summary>
            public byte ConnectedDevices;

            /// <summary>
            /// Il numero di ingressi collegati.
            /// </summary>
            public byte NumInputs;

            /// <summary>
            /// Il numer odi uscite da trasmettere.
            /// </summary>
            public byte NumOutputs;

            /// <summary>
            /// Il numero di attributi dinamici.
            /// </summary>
            public byte NumAttributes;

            /// <summary>
            /// La dimensione fissa del CDB.
            /// </summary>
            public short FixCDBLen;

            /// <summary>
            /// La dimensione degli attributi configurabili.
            /// </summary>
            public int AttributesSize;

            /// <summary>
            /// Lista degli IObjectItem Fixed items (Configuration) presenti.
            /// </summary>
            public List<IObjectItem> FixedItems;

            /// <summary>
            /// Lista degli IObjectItem Variable Items (Info e Outputs) presenti.
            /// </summary>
            public List<IObjectItem> VariableItems;
            
            /// <summary>
            /// Costruttore.
            /// </summary>
            public N2ObjectInfo()
          
            {
                // Both lists start empty so subclasses can append without null checks.
                FixedItems = new List<IObjectItem>();
                VariableItems = new List<IObjectItem>();
            }

            /// <summary>
            /// La dimensione totale dell'oggetto CDB.
            /// </summary>
            public short CDBDimension
            {
                get
                {
                    // 21 is the fixed CDB header: 7 header bytes, 9 request bytes and 5 device
                    // descriptor bytes. 8 and 5 match DIM_SNSR_INP_SIZE and DIM_SNSR_OUT_SIZE.
                    // Example: FixCDBLen 5, 2 inputs, 1 output, 8 attribute bytes gives
                    // 21+5+16+5+8 = 55. The cast truncates silently above 32767.
                    return (short)(21 + FixCDBLen + NumInputs * 8 + NumOutputs * 5 + AttributesSize);
                }
            }
        };

        /// <summary>
        /// buildItem.
        /// Costruisce l'oggetto BuilObjInfo a partire dal IAppObject.
        /// </summary>
        /// <param name="appObj">IAppObject</param>
        /// <returns>BuildObjInfo</returns>
        protected abstract N2ObjectInfo BuildItem(IAppObject appObj);

        /// <summary>
        /// compileDeviceInfo.
        /// 
        /// Compila la parte di CBD riservata al device
        /// </summary>
        /// <param name="objInfo">BuildObjInfo oggetto intermedio</param>
        /// <returns>I byte del descrittore del device.</returns>
        protected abstract byte[] CompileDeviceInfo(N2ObjectInfo objInfo);

        /// <summary>
        /// CalculateDDBLength.
        ///
        /// calcola la lunghezza totale del DDB e la restituisce
        /// </summary>
        /// <param name="appObj">IAppObject</param>
        /// <param name="objInfo">BuildObjInfo</param>
        /// <returns>La lunghezza del DDB.</returns>
        protected abstract short CalculateDDBLength(IAppObject appObj, N2ObjectInfo objInfo);

        /// <summary>
        /// Get the N2 polling mode override bit value
        /// </summary>
        /// <param name="oN2ObjectItem">N2 Object Item</param>
        /// <returns>true if N2override bit value is 1, false otherwis</returns>
        protected abstract bool GetOverrideBitValue(IN2ObjectItem oN2ObjectItem);

        /// <summary>
        /// Costruttore.
        /// </summary>
        public N2ObjectCompiler() :
            base()
        {
            // Only the objects path is read from this instance, to locate the XML size tables.
            m_Db = DBConnections.GetInstance();
        }

        /// <summary>
        /// Compila l'oggetto N2.
        /// </summary>
        /// <param name="obj">L'oggetto da compilare.</param>
        /// <returns>I byte compilati.</returns>
        public override ByteArray Compile(IAppObject obj)
        {
            ByteArray cdbHeader = new ByteArray();
            ByteArray cdbPayload = new ByteArray();
            ByteArray cdbDevices = new ByteArray();
            ByteArray cdb = new ByteArray();
            short nDataSize = 0;

            // BuildItem runs first because subclasses fill state here (gateway inputs) that
            // CompileDeviceInfo and CalculateDDBLength read later.
            N2ObjectInfo oObject = this.BuildItem(obj);

            // CDB HEADER
            cdb.Add((byte)0x00);
            // The cast throws if obj is not an INativeObject. Multi-byte fields are written
            // big-endian, so each little-endian BitConverter result is swapped.
            cdb.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes((obj as INativeObject).FwID)));
            cdb.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(oObject.CDBDimension)));

            // The DDB length has to come after the CDB size, in the order the header fields are
            // laid out.
            byte[] DDBLengthArray = BitConverter.GetBytes((CalculateDDBLength( obj, oObject)));
            cdb.AddRange(BaseConverter.SwapBytes(DDBLengthArray));

            // cdb is the 7-byte header: a leading zero, the 2-byte FwID, the 2-byte CDB size and
            // the 2-byte DDB size.
            cdbHeader.AddRange(cdb);

            // OBJECT REQUEST (CDB)
            // Questa sezione definisce un Header del CDB in cui sono specifiche le dimensioni
            // in byte dei vari blocchi che compongono l'oggetto N2.
            cdbPayload.Add(N2_OPEN_PROTOCOL);
            // Only one byte is written, so more than 255 devices cannot be represented.
            cdbPayload.Add(oObject.ConnectedDevices);
            cdbPayload.AddRange(new byte[2] { 0, 0 });
            cdbPayload.Add((byte)0xFF);
            cdbPayload.Add(oObject.NumInputs);
            cdbPayload.Add(oObject.NumOutputs);
            cdbPayload.Add(oObject.NumAttributes);

            // Aggiorno la dimensione del blocco Input.
            nDataSize = (short)(21 + oObject.FixCDBLen);

            // Inputs pointer
            cdbPayload.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(nDataSize)));

            // Aggiorno la dimensione del blocco Outputs.
            nDataSize += (short)(DIM_SNSR_INP_SIZE * oObject.NumInputs);

            // Value pointer (size of Input blocks)
            cdbPayload.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(nDataSize)));

            // Aggiorno la dimensione della lista degli attributi.
            nDataSize += (short)(DIM_SNSR_OUT_SIZE * oObject.NumOutputs);

            // Attributes pointer (size of Outpts blocks)
            cdbPayload.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(nDataSize)));

            // Aggiungo al payload l'header
            cdbHeader.AddRange(cdbPayload);

            // DEVICE DESCRIPTORS
            cdbDevices.AddRange(this.CompileDeviceInfo(oObject));

            // The descriptor must follow the pointers directly, because the pointers assume a
            // fixed layout ahead of the variable items.
            cdbHeader.AddRange(cdbDevices);

            // Gli ultimi blocchi raccolti sono quelli relativi agli attributi variabili
            // inclusi i dispositivi N2 registrati.
            foreach (IObjectItem oItem in oObject.VariableItems)
            {
                // Items are written in VariableItems order, which must match the input, output and
                // attribute pointers computed above.
                ByteArray cdbN2Var = this.pCompileN2Item(oItem);
                cdbHeader.AddRange(cdbN2Var);
            }

            return cdbHeader;
        }

        /// <summary>
        /// Compila le informazioni salvate ninl'oggetto applicativo.
        /// </summary>
        /// <param name="item">L'item interno dell'oggetto.</param>
        /// <returns>I byte compilati.</returns>
        private ByteArray pCompileN2Item(IObjectItem item)
        {
            // The cast throws for items that are not IN2ObjectItem, so every variable item must
            // implement it.
            IN2ObjectItem oN2ObjectItem = (IN2ObjectItem)item;
            ByteArray oN2Descriptor = new ByteArray();
            BitArray bits = new BitArray(8, false);
            BitArray bitsMode = new BitArray(8, false);

            // byte.Parse throws on non-numeric text or values above 255.
            byte nAttType = byte.Parse(oN2ObjectItem.ObjNumber);                      // offset #
            int nN2Type = GetN2ItemSizeID(oN2ObjectItem);
            // Only the low 3 bits of the size ID are kept, so an ID of 8 or more is truncated.
            bits[0] = ((nN2Type & 0x01) > 0);
            bits[1] = ((nN2Type & 0x02) > 0);
            bits[2] = ((nN2Type & 0x04) > 0);
            bits[3] = GetOverrideBitValue(oN2ObjectItem);
            // Only the low 3 bits of the bus address reach the mode byte, so addresses differing
            // above bit 2 encode the same way.
            int nBusAddres = Int16.Parse(oN2ObjectItem.RegNumber);               // N2 Bus Address
            bits[4] = ((nBusAddres & 0x01) > 0);
            bits[5] = ((nBusAddres & 0x02) > 0);
            bits[6] = ((nBusAddres & 0x04) > 0);

            // Any mode not listed here leaves the second byte at 0.
            switch (oN2ObjectItem.Mode)
            {
                case eN2PollMode.Algorithmic:
                    // auto bit (5)
                    bitsMode[5] = true;
                    break;

                case eN2PollMode.AlwaysPoll:
                    // auto bit (5)
                    bitsMode[5] = true;
                    break;

                case eN2PollMode.PollOnOverride:
                    bitsMode[6] = true;
                    break;

                case eN2PollMode.OverrideCheck:
                    // auto bit (5) and poll on Override Be careful they are in reversed order
                    bitsMode[5] = true;
                    bitsMode[6] = true;
                    break;
            }

            // N2 Mode byte: Size (bits 0-2) + Override (3) + Bus Address (bits 4-6). Bit 7 unused
            oN2Descriptor.Add(BaseConverter.BitsToByte(bits));

            // Second byte: poll-mode flags in bits 5 and 6.
            oN2Descriptor.Add(BaseConverter.BitsToByte(bitsMode));

            oN2Descriptor.Add(nAttType);

            oN2Descriptor.Add(byte.Parse(oN2ObjectItem.AttNumber));         // N2 AttributeID

            // box/GW input? --> copy 0.0 (bool)
            // box/GW Output? --> Nothing
            // Attributes --> Nothing
            if (item is IInput)
            {
                byte[] value = new byte[4];
                // Throws if Raw is longer than 4 bytes. Shorter values are zero-padded on the
                // right.
                Array.Copy(item.FWInfo.Raw, value, item.FWInfo.Raw.Length);
                oN2Descriptor.AddRange(value);
            }
            else
                if (item is IOutput)
                {
                    byte val = 0x0;
                    oN2Descriptor.Add(val); 
                }
                else
                    if (item is IAttribute)
                    {
                        // Region 5 items are written as a big-endian 4-byte float. This pairs with
                        // the 8-byte attribute size the room sensor counts for that region.
                        if (item.Type.TypeInfo.N2NativeRegion == 5)
                            oN2Descriptor.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(item.Value.ToSingle())));
                        else
                            oN2Descriptor.AddRange(Converter.ValueToRaw(item, true));
                    }
            return oN2Descriptor;
        }

        /// <summary>
        /// GetN2Type.
        /// </summary>
        /// <param name="oN2ObjectItem">IN2ObjectItem oggetto da convertire</param>
        /// <returns>nITem</returns>
        protected int GetN2ItemSizeID(IN2ObjectItem oN2ObjectItem)
        {
            string strRegion, strOffset;
            string strSizeDefID = "0";
            // The region comes from RegNumber, the same value used above as the bus address.
            strRegion = oN2ObjectItem.RegNumber; ;
            strOffset = oN2ObjectItem.AttNumber;

            string objectPath = Path.Combine(m_Db.ObjectsPath, "O_gateway_id");
            string xmlFile = Path.Combine(objectPath, "N2Open.xml");
            XPathDocument xmlDoc = new XPathDocument(xmlFile);
            // The IDs are concatenated into the XPath without escaping, so a quote in either ID
            // makes the expression invalid.
            string xPath = "N2Open/Regions/Region[@ID='" + strRegion + "']/Attributes/Attribute[@ID='" + strOffset + "']";

            XPathNavigator nav = xmlDoc.CreateNavigator().SelectSingleNode(xPath);
            // If no node matches, the size ID falls back to "0". The XML file is reloaded on every
            // call.
            if (nav != null)
                strSizeDefID = nav.GetAttribute("DataSize", "");

            // Throws if the DataSize attribute is missing (empty string) or not numeric.
            return Int32.Parse(strSizeDefID);
        }

        /// <summary>
        /// Returns SizeArea1 from GatewayInfo.xml for a size ID. If no entry matches, the ID itself
        /// is returned as the size.
        /// </summary>
        protected int GetSizeArea1(int nSizeID)
        {
            string strSizeDefID = nSizeID.ToString();
            string objectPath = Path.Combine(m_Db.ObjectsPath, "O_gateway_id");
            string xmlFile = Path.Combine(objectPath, "GatewayInfo.xml");
            XPathDocument xmlDoc = new XPathDocument(xmlFile);
            string xPath = "GatewayInfo/SizeDefs/SizeDef[@ID='" + strSizeDefID + "']";

            XPathNavigator nav = xmlDoc.CreateNavigator().SelectSingleNode(xPath);
            // Throws if the SizeArea1 attribute is missing or not numeric.
            if (nav != null)
                strSizeDefID = nav.GetAttribute("SizeArea1", "");

            return Int32.Parse(strSizeDefID);
        }
	}
}
