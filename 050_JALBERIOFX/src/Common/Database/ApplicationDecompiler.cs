using System;
using System.IO;
using System.Linq;
using System.Text;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
namespace JALBERIO.FX.Common.Database
{
    public class ApplicationDecompiler
    {
        /// <summary>
        /// Returns a database of the requested format filled from the image; an unrecognised format
        /// throws before any bytes are read.
        /// </summary>
        public IFwDatabase Decompile(byte[] stream, eCDBApplicationFormat cdbFormat)
        {
            // The factory supplies the empty database of matching concrete type, which the
            // builders below fill in place.
            IFwDatabase oFwdb = DatabaseFactory.CreateDatabase(cdbFormat);
            switch (cdbFormat)
            {
                case eCDBApplicationFormat.Distributed:
                    _buildDistributedFwDb(stream, oFwdb);
                    break;

                case eCDBApplicationFormat.Intermediate:
                    _buildIntermediateFwDb(stream, oFwdb);
                    break;

                case eCDBApplicationFormat.Standalone:
                    _buildStandAloneFwDb(stream, oFwdb);
                    break;

                default:
                    throw new Exception("Fw Database format not recognized");
            }
            return oFwdb;
        }

        public byte[] UpdateExportNode(byte[] apdFileStream, IFwDatabase fwDb)
        {
      
            //build linked database
            Linker oLinker = null;

            // The input bytes are the XML application file; only its Export node is rebuilt and
            // everything else in the document is kept.
            Stream exportedStream = new MemoryStream(apdFileStream);
            System.Xml.XmlDocument exportedApd = new System.Xml.XmlDocument();
            exportedApd.Load(exportedStream);
            // The path is relative to the document, so the root element must be Configuration with
            // a direct Export child, which ReplaceChild below requires.
            System.Xml.XmlNode oldXmlData = exportedApd.SelectSingleNode("Configuration/Export");

            // The linker is chosen from the database's own format; each cast requires fwDb to be
            // an FwDatabase.
            switch (fwDb.DBFormat)
            {
                case eCDBApplicationFormat.Distributed:
                    oLinker = new DistributedLinker((FwDatabase)fwDb);
                    break;

                case eCDBApplicationFormat.Intermediate:
                    oLinker = new IntermediateLinker((FwDatabase)fwDb);
                    break;

                case eCDBApplicationFormat.Standalone:
                    oLinker = new StandaloneLinker((FwDatabase)fwDb);
                    break;

                default:
                    throw new Exception("Fw Database format not recognized");
            }

            System.Xml.XmlNode newXmlData = oLinker.Link();
            // The linked node belongs to another XmlDocument, so it must be imported before it can
            // be inserted here.
            System.Xml.XmlNode newExport = exportedApd.ImportNode(newXmlData, true);
            exportedApd.DocumentElement.ReplaceChild(newExport, oldXmlData);
            // The rewritten document is returned as UTF-8 bytes of its OuterXml.
            return Encoding.UTF8.GetBytes(exportedApd.OuterXml);
        }

        #region Private methods
        /// <summary>
        /// Reads the 72-byte distributed header, the descriptor list that follows it, and the
        /// tables named by header offsets, then builds one table or control database per
        /// descriptor. A header offset of zero for the N2 table means that table is absent; the
        /// translation and array struct tables are always read.
        /// </summary>
        private void _buildDistributedFwDb(byte[] stream, IFwDatabase fwDb)
        {
            eDBTable tableType = (eDBTable)0;
            eDistributedAreaId distributedAreaType = (eDistributedAreaId)0;
            IFwDatabase oControlDb = null;
            int numberOfDescriptors = 0;
            int controlDbNum = 0;
            uint areaOffset = 0;
            uint areaLength = 0;
            byte[] area = null;
            int currentIndx = 0;

            try
            {
                //Header
                _addTableToFwDb(fwDb, eDBTable.DCP_HEADER, "Header", stream, currentIndx, 72);
                // The index is left at the first descriptor, where the loop below starts reading.
                currentIndx += 72;
                // Byte 21 of the header holds the number of 10-byte descriptors.
                numberOfDescriptors = _extractBytes(stream, 21, 1, false)[0];

                //Descriptors
                _addTableToFwDb(fwDb, eDBTable.DCP_DESCRIPTORS, "Descriptors", stream, currentIndx, numberOfDescriptors * 10);

                //Translation Table
                areaOffset = _extract4ByteValue(stream, 24, 4);
                // The translation table length comes from a 2-byte count at its start: 8 bytes per
                // entry plus 6, so a count of 3 gives 30 bytes.
                _addTableToFwDb(fwDb, eDBTable.DCP_TRANSLATION_TABLE, "Translation table", stream, (int)areaOffset, (_extract2ByteValue(stream, (int)areaOffset, 2) * 8) + 6);

                //N2 Table
                areaOffset = _extract4ByteValue(stream, 28, 4);
                // The N2 table offset sits at header byte 28; zero skips the table.
                if (areaOffset != 0)
                {
                    _buildN2Table(stream, (int)areaOffset, fwDb);
                }

                //Array Struct Table
                areaOffset = _extract4ByteValue(stream, 36, 4);
                // The array struct table length is the sum of its first two bytes times 4 plus 2;
                // counts 2 and 3 give 22 bytes.
                _addTableToFwDb(fwDb, eDBTable.DCP_ARRAY_STRUCT_TABLE, "Array struct table", stream, (int)areaOffset, (_extractBytes(stream, (int)areaOffset, 1, false)[0] + _extractBytes(stream, (int)areaOffset + 1, 1, false)[0]) * 4 + 2);


                //Area Area
                for (int i = 0; i < numberOfDescriptors; i++)
                {
                    //Each Area
                    area = _extractBytes(stream, currentIndx, 10, false);
                    // Each descriptor is: byte 0 area id, byte 1 control database number, bytes
                    // 2-5 area offset, bytes 6-9 area length.
                    areaOffset = _extract4ByteValue(area, 2, 4);
                    areaLength = _extract4ByteValue(area, 6, 4);
                    currentIndx += 10;

                    distributedAreaType = (eDistributedAreaId)_extractBytes(area, 0, 1, false)[0];



                    controlDbNum = _extractBytes(area, 1, 1, false)[0];
                    // Most area ids only choose the table type, which is added after the switch;
                    // device applications and display messages are handled inside the switch
                    // instead.
                    switch (distributedAreaType)
                    {
                        //If Device Application, was generated with INTERMEDIATE or STANDALONE
                        case eDistributedAreaId.DEVICE_APPLICATION:
                            area = _extractBytes(stream, (int)areaOffset, (int)areaLength, false);
                            // Byte 1 equal to zero marks a normal control application, which is
                            // always read as standalone.
                            if (controlDbNum == 0)//Normal Control
                            {
                                oControlDb = DatabaseFactory.CreateDatabase(eCDBApplicationFormat.Standalone);
                                _buildStandAloneFwDb(area, oControlDb);
                            }
                            else//Extended Control
                            {
                                //Detect if Intermediate or Standalone + extended
                                if (_extract2ByteValue(area, 32, 2) != 0)
                                {
                                    // Bytes 32-33 of the embedded application are the pointer at
                                    // index 12 of its pointers table (20-byte header plus 12), the
                                    // extended area offset; a nonzero value means the application
                                    // is read as intermediate.
                                    oControlDb = DatabaseFactory.CreateDatabase(eCDBApplicationFormat.Intermediate);
                                    _buildIntermediateFwDb(area, oControlDb);
                                }
                                else
                                {
                                    oControlDb = DatabaseFactory.CreateDatabase(eCDBApplicationFormat.Standalone);
                                    _buildStandAloneFwDb(area, oControlDb);
                                }
                            }

                            ((FwDistributedDatabase)fwDb).SetControlDatabase("D"+(++controlDbNum).ToString(), (FwDatabase)oControlDb);
                            // The key is the control number plus one, so number 0 is stored as
                            // "D1".
                            break;

                        case eDistributedAreaId.TOTALIZE_LOG_DISCOVERY:
                            tableType = eDBTable.DISTRIB_TOTALIZE_LOG;
                            break;

                        case eDistributedAreaId.Commissioning:
                            throw new Exception("Distributed database: Commissioning area never used ?");
                        case eDistributedAreaId.N2_ROUTING_TABLE:
                            tableType = eDBTable.DISTRIB_N2_ROUTING_TABLE;
                            break;

                        case eDistributedAreaId.ROUTING_TABLE:
                            tableType = eDBTable.DISTRIB_ROUTING_TABLE;
                            break;

                        case eDistributedAreaId.NETWORK_CONFIGURATION_TABLE:
                            tableType = eDBTable.DISTRIB_NETWORK_CONFIG_TABLE;
                            break;

                        case eDistributedAreaId.MASTER_RESOURCE_TABLE:
                            tableType = eDBTable.DISTRIB_MASTER_RESOURCE_TABLE;
                            break;

                        case eDistributedAreaId.DGRM_ACKNOWLEDGE_MESSAGE:
                        case eDistributedAreaId.DGRM_OPERATION_MESSAGE:
                            // The display area is attached to the control database stored under
                            // the same "D" key by a DEVICE_APPLICATION descriptor, so that
                            // descriptor must come earlier in the list.
                            oControlDb = ((FwDistributedDatabase)fwDb).GetControlDatabase("D"+(++controlDbNum).ToString());
                            if (oControlDb.DBFormat != eCDBApplicationFormat.Intermediate)
                            {//In Intermediate cdb exported by UCRS the display area is wrong.
                                _addTableToFwDb(oControlDb, eDBTable.DCP_DISPLAY, "Display", stream, (int)areaOffset, (int)areaLength);
                            }
                            break;

                        case eDistributedAreaId.DGRM_USER_MESSAGE:
                            tableType = eDBTable.DISTRIB_USER_MESSAGE;
                            break;

                        case eDistributedAreaId.REMOTE_TABLE:
                            tableType = eDBTable.DISTRIB_REMOTE_TABLE;
                            break;

                        case eDistributedAreaId.GRAPHIC:
                            tableType = eDBTable.DISTRIB_GRAPHIC;
                            break;

                        case eDistributedAreaId.GCD_TABLE:
                            tableType = eDBTable.DISTRIB_GCD_TABLE;
                            break;

                        case eDistributedAreaId.HARDWARE_CONFIG_TABLE:
                            tableType = eDBTable.DISTRIB_HARD_CONFIG_TABLE;
                            break;

                        case eDistributedAreaId.VTS_TABLE:
                            tableType = eDBTable.DISTRIB_VTS_TABLE;
                            break;

                        case eDistributedAreaId.PLAYEDTAPE_LOG:
                            tableType = eDBTable.DISTRIB_PLAYEDTAPE_LOG;
                            break;

                        case eDistributedAreaId.STRING_TABLE:
                            tableType = eDBTable.DISTRIB_STRING_TABLE;
                            break;

                        case eDistributedAreaId.VARIABLE_MESSAGE_TABLE:
                            tableType = eDBTable.DISTRIB_VARIABLE_MESSAGE_TABLE;
                            break;

                        default:
                            throw new Exception("Error during de-compilation of distributed database: Descriptors not recognized.");

                    }
                    // These three area types were already consumed in the switch; all others
                    // become a table in the distributed database named after its table type.
                    if (!(distributedAreaType == eDistributedAreaId.DEVICE_APPLICATION ||
                        distributedAreaType == eDistributedAreaId.DGRM_ACKNOWLEDGE_MESSAGE ||
                        distributedAreaType == eDistributedAreaId.DGRM_OPERATION_MESSAGE))
                    {
                        //For dgrm areas no data is import'ed into the  distributed database
                        _addTableToFwDb(fwDb, tableType, tableType.ToString(), stream, (int)areaOffset, (int)areaLength);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the message of the inner exception is carried forward, so nested reads
                // produce messages such as "distributed ...: ... intermediate ...: ...".
                throw new Exception("Error during de-compilation of distributed database: " + ex.Message);
            }
        }

        /// <summary>
        /// Reads the header and pointers, then each area whose 2-byte pointer is nonzero; pointer
        /// slots 0, 2, 4, 6, 8 and 10 give Objects, volatile points, permanent points, N2, LON and
        /// permanent values.
        /// </summary>
        private void _buildStandAloneFwDb(byte[] stream, IFwDatabase fwDb)
        {
            IDBTable pointers = null;
            int length = 0;
            UInt16 offset = 0;
            try
            {
                //Header and Pointers
                _buildStandAloneHeader(stream, fwDb);

                //Objects
                pointers = (DBTable)fwDb.GetArea(eDBArea.MainDB).GetTable(eDBTable.Pointers);
                // The Objects area starts with its own total length in 2 bytes.
                offset = _extract2ByteValue(pointers.GetBytes(), 0, 2);
                if (offset != 0)
                {
                    length = _extract2ByteValue(stream, offset, 2);
                    _addTableToFwDb(fwDb, eDBTable.Objects, "Objects", stream, offset, length);

                }


                //Volatile
                offset = _extract2ByteValue(pointers.GetBytes(), 2, 2);
                if (offset != 0)
                {
                    // The point count is the second byte of the area; 6 bytes per volatile point
                    // plus 2, so 5 points give 32 bytes.
                    byte volatilePoints = _extractBytes(stream, offset + 1, 1, false)[0];
                    length = (volatilePoints * 6) + 2;
                    _addTableToFwDb(fwDb, eDBTable.NV, "Volatile Points", stream, offset, length);
                }



                //Permanent
                offset = _extract2ByteValue(pointers.GetBytes(), 4, 2);
                if (offset != 0)
                {
                    // Permanent points use 4 bytes each plus 2, so 5 points give 22 bytes.
                    byte permanentPoints = _extractBytes(stream, offset + 1, 1, false)[0];
                    length = (permanentPoints * 4) + 2;
                    _addTableToFwDb(fwDb, eDBTable.CP, "Permanent Points", stream, offset, length);
                }

                //N2
                offset = _extract2ByteValue(pointers.GetBytes(), 6, 2);
                if (offset != 0)
                {
                    //N2+exGlob
                    _buildN2Table(stream, offset, fwDb);
                }

                
                offset = _extract2ByteValue(pointers.GetBytes(), 8, 2);
                if (offset != 0)
                {
                    //Lon+N1
                    length = _extract2ByteValue(stream, offset, 2);
                    _addTableToFwDb(fwDb, eDBTable.LON, "LON table", stream, offset, length);
                }


                //Global
                offset = _extract2ByteValue(pointers.GetBytes(), 10, 2);
                if (offset != 0)
                {
                    // Permanent values run to the end of the given stream; when called with a
                    // truncated prefix from the intermediate reader they stop at the extended
                    // area.
                    length = stream.Length - offset;
                    _addTableToFwDb(fwDb, eDBTable.CPValues, "Permanent points values", stream, offset, length);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error during de-compilation of standalone database: " + ex.Message);
            }
        }

        /// <summary>
        /// An intermediate image is a standalone image followed by an optional extended area whose
        /// offset is pointer slot 12.
        /// </summary>
        private void _buildIntermediateFwDb(byte[] stream, IFwDatabase fwDb)
        {
            IDBTable pointers = null;
            int length = 0;
            UInt16 offset = 0;
            //In the original database pointers table, the position 12, 2 bytes,
            //is the starting address (from the beginning of the device database)
            //of the Extended area.
            try
            {
                //Header and Pointers
                _buildStandAloneHeader(stream, fwDb);

                pointers = (DBTable)fwDb.GetArea(eDBArea.MainDB).GetTable(eDBTable.Pointers);
                // The pointers table starts at byte 20, so slot 12 is the same bytes that the
                // distributed reader tests at 32-33.
                offset = _extract2ByteValue(pointers.GetBytes(), 12, 2);
                if (offset != 0)
                {

                    length = stream.Length - offset;
                    // Only the bytes before the extended area are parsed as standalone, which
                    // keeps the standalone tables from spilling into it.
                    _buildStandAloneFwDb(_extractBytes(stream, 0, offset, false), fwDb);
                    _addTableToFwDb(fwDb, eDBTable.DF_EXTENDED, "Extended", stream, offset, length);
                }
                else
                {
                    // With no extended area the whole image is read as standalone.
                    _buildStandAloneFwDb(stream, fwDb);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Error during de-compilation of intermediate database: " + ex.Message);
            }
        }

        private void _buildStandAloneHeader(byte[] stream, IFwDatabase fwDb)
        {
            int from = 0;

            // The header is bytes 0-19 and the pointers table bytes 20-33, seven 2-byte offsets.
            _addTableToFwDb(fwDb, eDBTable.Header, "Header", stream, from, 20);
            from += 20;
            _addTableToFwDb(fwDb, eDBTable.Pointers, "Pointers", stream, from, 14);

        }

        private void _buildN2Table(byte[] stream, int offset, IFwDatabase fwDb)
        {
            int n2tableLength = 0;
            // The three leading counts are summed into an int, so a sum above 255 does not wrap.
            int n2tableLengthPoints = _extractBytes(stream, offset, 1, false)[0];
            n2tableLengthPoints += _extractBytes(stream, offset + 1, 1, false)[0];
            n2tableLengthPoints += _extractBytes(stream, offset + 2, 1, false)[0];
            // Three counts of 1, 2 and 2 give 5 * 4 + 3 = 23 bytes.
            n2tableLength = (n2tableLengthPoints * 4) + 3;
            // Distributed images pad the table to an even length, so 23 becomes 24 there.
            if (fwDb.DBFormat == eCDBApplicationFormat.Distributed && n2tableLength % 2 == 1)
            {
                n2tableLength++;
            }

            _addTableToFwDb(fwDb, eDBTable.N2, "N2 table", stream, offset, n2tableLength);
        }
        #endregion
        #region Private util methods
        /// <summary>
        /// Copies the byte range into a new table of the given type, labelled with tableDesc, and
        /// stores it in the database.
        /// </summary>
        private void _addTableToFwDb(IFwDatabase fwDb, eDBTable tableType, string tableDesc, byte[] stream, int startIndx, int length)
        {
            DBTable oTable = null;
            oTable = (DBTable)DatabaseFactory.CreateTable(tableType);
            oTable.AddBytes(tableDesc, _extractBytes(stream, startIndx, length, false));
            fwDb.SetTable(oTable);
        }

        /// <summary>
        /// Reverses the bytes before BitConverter, so on a little-endian host the value is read
        /// big-endian: bytes 01 02 give 0x0102, 258.
        /// </summary>
        private UInt16 _extract2ByteValue(byte[] stream, int startIndx, int length)
        {
            return BitConverter.ToUInt16(_extractBytes(stream, startIndx, length, true), 0);
        }
        private UInt32 _extract4ByteValue(byte[] stream, int startIndx, int length)
        {
            return BitConverter.ToUInt32(_extractBytes(stream, startIndx, length, true), 0);
        }
        /// <summary>
        /// Array.Copy throws when the range runs past the end of stream or is negative; a zero
        /// length returns an empty array.
        /// </summary>
        private byte[] _extractBytes(byte[] stream, int startIndx, int length, bool reverse)
        {
            byte[] bytes = null;
            bytes = new byte[length];
            Array.Copy(stream, startIndx, bytes, 0, bytes.Length);
            if (reverse)
            {
                Array.Reverse(bytes);
            }
            return bytes;
        }
        #endregion
    }
}
