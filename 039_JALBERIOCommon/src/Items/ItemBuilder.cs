using System;
using System.Xml;
using System.Text;
using System.IO;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// This class enables loading and saving item objects from/to XML files.
    /// </summary>
    public class ItemBuilder
    {
        #region Statics

        /// <summary>
        /// Shared across all calls and reassigned on each DeSerialize, so concurrent loads use
        /// whichever instance was set last.
        /// </summary>
        private static TypeBuilder m_snvtBuilder;

        /// <summary>
        /// This builder method creates an item variable given its name and type.
        /// </summary>
        /// <param name="name">The name of the item to be created.</param>
        /// <param name="type">The type of the item to be created.</param>
        /// <returns>an Item object according to the requested type.</returns>
        public static IItem Build(string name, IType type)
        {
            Item item = null;
            if (type is StructType)
            {
                // Struct items get their field collection from the struct type; the index passed
                // here is 0 because a top-level item has no position in a parent.
                item = new StructItem(type as StructType, name, 0);
            }
            else
            {
                item = new Item(type, name);
            }
            return item;
        }

        /// <summary>
        /// This methods gets an item and serializes it to an xml file.
        /// </summary>
        /// <param name="filename">The full path to save the file (the actual save filename).</param>
        /// <param name="item">The item object.</param>
        public static void Serialize(string filename, IItem item)
        {
            try
            {
                // The file is created or overwritten here; if a later step throws, the writer is
                // not closed and the file may stay open and partial.
                XmlTextWriter writer = new XmlTextWriter(filename, Encoding.UTF8);
                writer.Formatting = Formatting.Indented;
                writer.WriteStartDocument();
                pSerialize(writer, item);
                writer.WriteEndDocument();
                writer.Flush();
                writer.Close();
            }
            catch (Exception e)
            {
                // Only the message is kept, so the original exception type and stack trace are
                // lost to callers.
                throw new IOException("Error in Serialization. \n" + e.Message);
            }
        }

        /// <summary>
        /// This methods gets an item and returns it as an XML string.
        /// </summary>
        /// <param name="item">The item object.</param>
        public static string Serialize(IItem item)
        {
            try
            {
                StringBuilder xmlFileContent = new StringBuilder();
                TextWriter textWriter = new StringWriter(xmlFileContent);
                // A StringWriter reports UTF-16, so the XML declaration written next names UTF-16
                // even though the result is a .NET string.
                XmlTextWriter writer = new XmlTextWriter(textWriter);
                writer.WriteStartDocument();
                pSerialize(writer, item);
                writer.WriteEndDocument();
                writer.Flush();
                writer.Close();
                // Reads the StringBuilder filled by the writer; this must come after Flush so no
                // buffered output is missing.
                return textWriter.ToString();
            }
            catch (Exception e)
            {
                throw new IOException("Error in Serialization. \n" + e.Message);
            }
        }

        /// <summary>
        /// This methods gets an xml file path and builds an item from this file.
        /// </summary>
        /// <param name="filename">The full path of the xml file.</param>
        public static IItem DeSerialize(string filename)
        {
            IItem item = null;
            try
            {
                m_snvtBuilder = TypeBuilder.GetInstance();

                XmlTextReader reader = new XmlTextReader(filename);
                // External entities and DTD references are not fetched while loading.
                reader.XmlResolver = null;
                XmlDocument doc = new XmlDocument();
                doc.XmlResolver = null;
                doc.Load(reader);
                // Takes the first FIELD in document order, which is the root item; nested FIELD
                // elements are reached by recursion.
                XmlNode node = doc.SelectSingleNode("//FIELD");
                short index = 0;
                // The index is passed down the recursion but is not changed by it.
                item = pDeSerialize(node, ref index);
                reader.Close();
            }
            catch (Exception e)
            {
                throw new FileFormatException(e.Message);
            }
            return item;
        }

        /// <summary>
        /// This methods gets an xml string or an xml file path and builds an item from it.
        /// </summary>
        /// <param name="xml">The xml string or the full path of the xml file.</param>
        /// <param name="isXMLString">if true means that the first param is the xml string, otherwise it's the path.</param>
        public static IItem DeSerialize(string xml, bool isXMLString)
        {
            IItem item = null;
            if (isXMLString)
            {
                try
                {
                    m_snvtBuilder = TypeBuilder.GetInstance();
                    XmlDocument doc = new XmlDocument();
                    doc.XmlResolver = null;
                    doc.LoadXml(xml);
                    XmlNode node = doc.SelectSingleNode("//FIELD");
                    short index = 0;
                    item = pDeSerialize(node, ref index);
                }
                catch (Exception e)
                {
                    throw new JALBERIO.Common.Exceptions.FormatException(e.Message);
                }
            }
            else
            {
                // File loading reports errors as FileFormatException, while string loading reports
                // FormatException.
                item = DeSerialize(xml);
            }
            return item;
        }

        #endregion

        #region Private Methods

        // get an xml node and construct an item from this node
        private static IItem pDeSerialize(XmlNode node, ref short fieldIndex)
        {
            bool isArray = false;
            IItem item = null;
            try
            {
                string strvalue = null;

                string name = node.SelectSingleNode("@Name").Value;
                // Arrays are marked only by this name prefix, matching what pSerialize writes.
                isArray = (name.StartsWith("ARRAY_"));

                string typeName = node.SelectSingleNode("@Type").Value;

                // Must come after m_snvtBuilder is set by a public DeSerialize; otherwise this
                // throws and is reported as a format error.
                IType type = m_snvtBuilder.Build(typeName);

                if (!isArray)
                {
                    item = Build(name, type);

                    if (type is StructType)
                    {
                        StructItem structItem = (StructItem)item;
                        FieldItems collection = (FieldItems)structItem.Fields;
                        // Without clearing, the default fields from the type would remain ahead of
                        // the loaded ones.
                        collection.Clear();
                        XmlNode fieldsNode = node.SelectSingleNode("FIELDS");
                        XmlNodeList xmlFields = fieldsNode.SelectNodes("FIELD");
                        int index = 0;
                        foreach (XmlNode xmlNode in xmlFields)
                        {
                            // A child that does not deserialize to Item gives null here, and the
                            // next line throws, which is reported as a format error.
                            Item fieldItem = pDeSerialize(xmlNode, ref fieldIndex) as Item;
                            fieldItem.Parent = structItem;
                            // Positions are 0-based in XML order, so the third FIELD under FIELDS
                            // gets index 2.
                            fieldItem.Index = index++;
                            collection.Add(fieldItem);
                        }
                    }
                    else if (type is EnumType)
                    {
                        XmlNode xmlNode = node.SelectSingleNode("@Value");
                        if (xmlNode != null)
                        {
                            strvalue = node.SelectSingleNode("@Value").Value;
                            // Splitting on '(', ',' and ')' turns a value like "X(3,ON)" into
                            // ["X","3","ON",""], so strs[1] is the number and strs[2] the
                            // description.
                            string[] strs = strvalue.Split("(,)".ToCharArray());

                            string descr = strs[2];
                            string num = strs[1];
                            State state = new State(descr, int.Parse(num));
                            item.Value = ((EnumType)type).CreateValue(state);
                        }
                    }
                    else if (type is NumericType)
                    {
                        XmlNode xmlNode = node.SelectSingleNode("@Value");
                        if (xmlNode != null)
                        {
                            strvalue = xmlNode.Value;
                            // Double.Parse uses the current culture, so a value saved under a
                            // comma-decimal culture may not load under another.
                            item.Value = ((NumericType)type).CreateValue(Double.Parse(strvalue));
                        }
                    }
                    else if (type is TextType)
                    {
                        XmlNode xmlNode = node.SelectSingleNode("@Value");
                        if (xmlNode != null)
                        {
                            strvalue = xmlNode.Value;
                            item.Value = ((TextType)type).CreateValue(strvalue);
                        }
                    }
                }
                else
                {
                    ArrayType arrType = new ArrayType("1", "Array", null, null, type);
                    // Strips the 6-character "ARRAY_" prefix, so "ARRAY_Temps" becomes "Temps".
                    item = new Item(arrType, name.Substring(6));
                    XmlNode xmlNode = node.SelectSingleNode("@Value");
                    if (xmlNode != null)
                    {
                        strvalue = xmlNode.Value;
                        item.Value = (arrType).CreateValue(strvalue);
                    }
                }

            }
            catch (Exception e)
            {
                // Nested failures are wrapped again at each level, so the message repeats this
                // prefix once per struct depth.
                throw new FileFormatException("Ivalid file format. \n" + e.Message);
            }

            return item;
        }

        // item serialization (recursive procedure)
        private static void pSerialize(XmlTextWriter writer, IItem item)
        {
            string strname = "";
            string sztypename = "";
            writer.WriteStartElement("FIELD");

            if (!(item.Type is IArrayType))
            {
                strname = item.Name;
                sztypename = item.Type.ID;
            }
            else
            {
                strname = "ARRAY_" + item.Name;
                // For arrays, only the element type ID is saved, and the array type is rebuilt on
                // load from the name prefix.
                sztypename = ((IArrayType)item.Type).ElementType.ID;
            }

            writer.WriteAttributeString("Name", strname);
            writer.WriteAttributeString("Type", sztypename); // just the plain type identifier

            if (item is StructItem)
            {
                StructItem structItem = (StructItem)item;
                writer.WriteStartElement("FIELDS");

                // Fields must be Item instances; any other IFieldItem makes the foreach cast
                // throw.
                foreach (Item fieldItem in structItem.Fields)
                {
                    pSerialize(writer, fieldItem);
                }
                writer.WriteEndElement();
            }
            else if (item.Value != null)
            {
                // Struct items never write a Value attribute; their content is carried only by
                // nested FIELD elements.
                writer.WriteAttributeString("Value", item.Value.ToString());
            }

            writer.WriteEndElement();
        }

        #endregion
    }
}
