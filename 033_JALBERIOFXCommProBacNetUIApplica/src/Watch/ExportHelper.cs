using System;
using System.Data;
using System.Data.OleDb;
using System.Xml;
using System.IO;
using System.Text;
using System.Xml.Xsl;
using System.Xml.XPath;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
	/// <summary>
	/// Writes a DataTable to a file, either as delimited text through an XSLT stylesheet generated
	/// for each call, or as the dataset's XML.
	/// </summary>
	public class ExportHelper
	{
		public enum ExportFormat
		{	
			CSV,
			Excel,
			WorkBook,
			Xml
		};

		#region Constructor

		public ExportHelper()
		{ }

		#endregion

		#region Methods

		/// <summary>
		/// Excel produces tab-delimited text, not a workbook. WorkBook matches no case, so nothing
		/// is written for it.
		/// </summary>
		public static void Export(DataTable dt, string filePath, ExportFormat format) 
		{ 
			try
			{
				switch(format)
				{
					case ExportFormat.CSV:
						ExportDelimited(dt, filePath, format);
						break;
					case ExportFormat.Excel:
						ExportDelimited(dt, filePath, format);
						break;
					case ExportFormat.Xml:
						ExportXML(dt, filePath);
						break;
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}
			
		} //endof: Export

		public static void ExportDelimited(DataTable dt, string filePath, ExportFormat format) 
		{ 
			try
			{
				// Text values that appear in header.
				string[] headers = new string[dt.Columns.Count];

				// Xml tags that appear in the data.
				string[] fields  = new string[dt.Columns.Count];

				// Loop through columns and build string array of caption for exportation
				// and save column name for the XML field name.
				for(int i=0; i<dt.Columns.Count; i++)
				{
					// Header value for export
					headers[i] = dt.Columns[i].Caption;

					// Field tags
					string strFieldTag = dt.Columns[i].ColumnName;
					dt.Columns[i].ColumnName = strFieldTag;
					fields[i] = ReplaceWithXMLChars(strFieldTag);

				}//endfor
                // Headers come from column captions and fields from column names. Each field is
                // used as an XPath child name under each Values row.
                ExportDelimited(dt, filePath, format, headers, fields);
			}// end: try
			catch (Exception ex)
			{
				throw ex;
			}


		} //endof: ExportDelimited
		public static void ExportDelimited(DataTable dt, string filePath, ExportFormat format, string[] headers, string[] fields)
		{
			try
			{

				// We will always rebuild the Xsl to allow multiple 
				// files to be exported with one method.
				// In other words, so we can export to multiple files
				// dynamically with each call to export without having to
				// code for that condition.
                DataSet dataSet = CreateExportDataSet(dt);
				XslTransform xslt = CreateXslTransform(format, headers, fields);
											
				// The dataset view has the root element Export and one Values element per row,
				// with one child element per column. This is the shape the "Export/Values" select
				// in the stylesheet expects.
				XmlDataDocument xmlDoc = new XmlDataDocument(dataSet);
				StringWriter result = new StringWriter();
				// Process anchor links for each row
				// using the xslt Stylesheet
				xslt.Transform(xmlDoc, null, result, null);
			
				// Write the result to file
				StreamWriter sw = new StreamWriter(filePath);
				// WriteLine adds a newline after the last row. Each row's own line break comes
				// before the row.
				sw.WriteLine(result.ToString());
				sw.Close();
				result.Close();

			}//end: try
			catch (Exception ex)
			{
				throw ex;
			}
		} //endof: ExportDelimited

	
		public static void ExportXML(DataTable dt, string filePath)
		{

			try
			{

                DataSet dataSet = CreateExportDataSet(dt);
				XmlDataDocument xmlDoc = new XmlDataDocument(dataSet);
			
				// Write the result to file
				StreamWriter sw = new StreamWriter(filePath);
				sw.Write(xmlDoc.OuterXml);
				sw.Close();
			}//end: try
			catch (Exception ex)
			{
				throw ex;
			}
		} //endof: ExportXML

        private static XslTransform CreateXslTransform(ExportHelper.ExportFormat format, string[] headers, string[] fields)
        {
            try
            {
                // Make output file
                MemoryStream stream = new MemoryStream();

                // Make XSL
                XmlTextWriter xsltWriter = new XmlTextWriter(stream, Encoding.UTF8);

                // Build the stylesheet for transformation.
                CreateStyleSheet(xsltWriter, format, headers, fields);


                // Rewinds to the start so the stylesheet just written can be read back.
                // CreateStyleSheet flushes the writer at its end, so all of it is in the stream.
                stream.Seek(0, SeekOrigin.Begin);

                // Load the XSL
                XslTransform xslt = new XslTransform();
                xslt.Load(new XmlTextReader(stream), null, null);

                // Close the stream
                xsltWriter.Close();
                stream.Close();

                // return the results
                return xslt;

            }
            catch (Exception ex)
            {
                throw ex;
            }

        }//endof: CreateXslTransform

		/// <summary>
		/// The stylesheet outputs one line of quoted captions, then each Values row preceded by
		/// CRLF. CSV separates with commas, and every other format uses tabs. For example, headers
		/// {"Name","Temp"} give "Name","Temp", and a row gives "AHU1","21.5" on the next line.
		/// </summary>
		public static void CreateStyleSheet(XmlTextWriter writer, ExportHelper.ExportFormat format, string[] headers, string[] fields)
		{

			try
			{
				// Xsl/Xslt Namespace
				string strXSL = "http://www.w3.org/1999/XSL/Transform";

				// Write preliminaries	
				writer.Formatting = Formatting.Indented;
				writer.WriteStartDocument();

				// Start Stylesheet
				writer.WriteStartElement("xsl", "stylesheet", strXSL);
				writer.WriteAttributeString("version", "1.0");
				
				// Add template output method.
				writer.WriteStartElement("xsl:output");
				writer.WriteAttributeString("method", "text");
				writer.WriteAttributeString("version", "4.0");
				writer.WriteEndElement();
				
				// Start matching template
				writer.WriteStartElement("xsl:template");
				writer.WriteAttributeString("match", "/");
			
				// Client headers
				for(int i = 0; i < headers.Length; i++)
				{

					writer.WriteString("\"");
					writer.WriteStartElement("xsl:value-of");
					// Each caption is placed inside single quotes as an XPath string literal, so a
					// caption must not contain a single quote.
					writer.WriteAttributeString("select", "'" + headers[i] + "'");
					writer.WriteEndElement();
					writer.WriteString("\"");	

					// The separator test uses fields.Length, so headers and fields are expected to
					// be the same length.
					if(i != fields.Length - 1)
					{
						switch(format)
						{
							case ExportFormat.CSV:
								writer.WriteString(",");
								break;
							default:
								writer.WriteString("\t");
								break;
						}
					} //endof: if(i != len-1)

				} // endfor: client headers						

				writer.WriteStartElement("xsl:for-each");
				writer.WriteAttributeString("select", "Export/Values");
				writer.WriteString("\r\n");

				// Client Table Data
				for(int i = 0; i < fields.Length; i++)
				{
			
					writer.WriteString("\"");
					writer.WriteStartElement("xsl:value-of");
					writer.WriteAttributeString("select", fields[i]);
					writer.WriteEndElement();
					writer.WriteString("\"");					
			
					if(i != fields.Length -1 )
					{
						switch(format)
						{
							case ExportFormat.CSV:
								writer.WriteString(",");
								break;
							default:
								writer.WriteString("\t");
								break;
						}
					}//endof: - if(i != fields.Length-1)

				}// endfor: client data
									
				// End for each
				writer.WriteEndElement(); 
				
				// End template
				writer.WriteEndElement(); 

				// End document
				writer.WriteEndElement(); 
				writer.WriteEndDocument();
				writer.Flush();
			}
			catch (Exception ex)
			{
				throw ex;
			}

		} //endof: CreateStyleSheet - writer

	
		public void ExportStyleSheet(string filePath, ExportFormat format, string[] headers, string[] fields)
		{
			try
			{
				// Make output file.
				FileStream	fsStyleSheet = new FileStream(filePath, FileMode.Create); 

				// Write the output stylesheet
				XmlTextWriter	writer = new XmlTextWriter (fsStyleSheet, Encoding.UTF8);

				CreateStyleSheet(writer, format, headers, fields);
			
				// Read output stylesheet into xslt
				writer.Flush();
				fsStyleSheet.Close();
			}
			catch (Exception ex)
			{
				throw ex;
			}

		}//endof: ExportStyleSheet

        /// <summary>
        /// The table is copied because a DataTable can belong to only one DataSet, and renaming the
        /// copy leaves the caller's table name unchanged. The names Export and Values are the ones
        /// the stylesheet selects.
        /// </summary>
        private static DataSet CreateExportDataSet(DataTable dt)
        {
            // Convert the DataTable into a DataSet for 
            // the transformation.  Named so to force
            // xml based field names with no blank spaces.
            DataTable copyDataTable = dt.Copy();
            copyDataTable.TableName = "Values";
            DataSet dataSet = new DataSet("Export");
            dataSet.Tables.Add(copyDataTable);

            return dataSet;
        }//endof: CreateExportDataSet

		/// <summary>
		/// Encodes characters as XML name escapes: "Set Point #1" becomes
		/// "Set_x0020_Point_x0020__x0023_1".
		/// </summary>
		private static string ReplaceWithXMLChars(string fieldName)
		{
			fieldName = fieldName.Replace(" ", "_x0020_");
			fieldName = fieldName.Replace("%", "_x0025_");
			fieldName = fieldName.Replace("#", "_x0023_");
			fieldName = fieldName.Replace("&", "_x0026_");
			fieldName = fieldName.Replace("/", "_x002F_");
			
			return fieldName;

		}

		#endregion

	}//endof: class ExportHelper
}//endof: namespace
