/*
 * Builds the array/struct map table of the firmware database from an application's network items.
 * It first writes the struct and array counters held by the compiling dictionary. It then walks
 * the network profile's items and sends each struct-typed item to one of two byte buffers,
 * depending on whether its type is an array. Each buffer is appended as its own named entry,
 * STRUCT before ARRAY. Every item contributes its application reference bytes, its type factor and
 * its field count, in that order.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common.Database;
using JALBERIO.Utilities.Converters;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Compilers.Translators
{
    public class ArrayStructTableTranslator : TableTranslator
    {
        /// <summary>
        /// Compiling dictionary that supplies the struct and array counters and turns each item key
        /// into a hex application reference.
        /// </summary>
        private readonly ICompilingDictionary m_Reference;

        public ArrayStructTableTranslator(FwDatabase db, ICompilingDictionary references) : base(db)
        {
            m_Reference = references;
        }

        override public DBTable Translate(Object source)
        {
            DBTable oTable =  (DBTable)DatabaseFactory.CreateTable(eDBTable.ArrayStructMap);
            IApplication oSource = source as IApplication;
            Check.Assert(oSource != null, "Source must be an IApplication");

            // Both counters are cast to byte, so a counter above 255 keeps only its low eight bits
            // (300 is stored as 44).
            oTable.Add("Num. Struct", (byte)m_Reference.StructCounter);
            oTable.Add("Num. Array", (byte)m_Reference.ArrayCounter);

            DBTable.ByteArray baStruct = new DBTable.ByteArray();
            DBTable.ByteArray baArray = new DBTable.ByteArray();

            //NOTES: we cannot use VolatileItems property to read applications items because of ItemToItem implementation,
            // linked items are not stored in volatile area.
            // So we browse our network items.
            IEnumerable<INetworkItem> oNetItems = oSource.NetworkProfile.NetworkItems;
            foreach (INetworkItem netItem in oNetItems)
            {
                IStructType structType = netItem.Type as IStructType;

                // Network items whose type is not a struct type add nothing to either buffer.
                if (structType != null)
                {
                    if (structType.IsArray)
                    {
                        pAddItem(netItem, baArray, true);
                    }
                    else
                    {
                        pAddItem(netItem, baStruct, false);
                    }
                }
            }

            oTable.AddBytes("STRUCT", baStruct);
            oTable.AddBytes("ARRAY", baArray);

            return oTable;
        }

        /// <summary>
        /// Record layout: the reference bytes decoded from the dictionary's hex string, one factor
        /// byte, then one field-count byte. Array and struct records share this layout and differ
        /// only in the buffer that receives them.
        /// </summary>
        private void pAddItem(INetworkItem netItem, DBTable.ByteArray bytes, bool isArray)
        {
            Byte[] temp = BaseConverter.HexToByte(m_Reference.GetApplicationReference(netItem.Key));
            bytes.AddRange(temp);

            byte factor = netItem.Type.TypeInfo.Factor;
            bytes.Add(factor);

            // Every struct-typed network item must also implement IStructItem, otherwise this cast
            // throws InvalidCastException.
            IStructItem structItem = (IStructItem)netItem;
            // The field count is cast to a single byte, so a struct with 256 fields would be
            // written as 0.
            Byte bFieldsNumber = (Byte)structItem.Fields.Count;

            bytes.Add(bFieldsNumber);
        }
    }
}
