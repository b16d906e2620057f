/*
 * Converts a DeviceTemplate to and from XML by way of an FXDeviceTemplateData snapshot: the
 * template fills it through SaveTemplateData or reads it back through LoadTemplateData, and
 * XmlSerializer writes or reads the snapshot. Overloads take either a caller-owned
 * XmlWriter/XmlReader or a file path. The file-path versions open and close the stream themselves,
 * set TemplateName from the file name and log a localized message through the ResourceManager
 * passed to the constructor. Conversion errors are logged and rethrown as ApplicationException
 * carrying only the original message.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Resources;

using JALBERIO.UI.Forms;
using JALBERIO.Utilities.Tracer;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
	class DeviceTemplateManager
	{
        ResourceManager _rsM;
        public DeviceTemplateManager(ResourceManager rsM)
        {
            _rsM = rsM;
        }

        public bool SerializeTemplate(DeviceTemplate template, XmlWriter writer)
		{
			// Failure always ends in the throw below, so this method never returns false.
			bool bSuccess = false;
			
			try
			{
				FXDeviceTemplateData fxTemplateData = new FXDeviceTemplateData();
				template.SaveTemplateData(fxTemplateData);
			
				_serializeTemplateData(fxTemplateData, writer);
				bSuccess = true;
			}
			catch (Exception ex)
			{
                LogTracer.WriteException("SerializeTemplate Error: ", ex);
				// Only the message is kept; the original exception type and stack trace reach only
				// the log.
				throw new ApplicationException(ex.Message);
			}
			
			return bSuccess;
		}

		public bool SerializeTemplate(DeviceTemplate template, string fileName)
		{
			bool bSuccess = false;
			// The file is opened outside the try, so an error while opening it propagates unlogged
			// and unwrapped.
			TextWriter writer = new StreamWriter(fileName);
			
			try
			{
				FXDeviceTemplateData fxTemplateData = new FXDeviceTemplateData();
                template.SaveTemplateData(fxTemplateData);
			
				_serializeTemplateData(fxTemplateData, writer);
                // The name is assigned only after serialization has succeeded.
                template.TemplateName = _getTemplateName(fileName);
			
				bSuccess = true;

                LogTracer.WriteMessage(Utilities.GetTextFromKey(_rsM, eLocalization.KEY_TEMPLATE_SAVED_LOGGER.ToString()) + fileName);
			}
			catch (Exception ex)
			{
				bSuccess = false;
                LogTracer.WriteException("DeviceTemplateManager.SerializeTemplate Error: ", ex);
				throw new ApplicationException(ex.Message);
			}
			finally
			{
				// Closing here flushes the XML to disk, even if serialization failed partway.
				if (writer != null)
					writer.Close();
			}
			
			return bSuccess;
		}

        public DeviceTemplate DeserializeTemplate(XmlReader reader)
		{
			DeviceTemplate template = null;
			
			try
			{
				FXDeviceTemplateData fxTemplateData = _deserializeTemplateData(reader);
                template = new DeviceTemplate();
                template.LoadTemplateData(fxTemplateData);
			}
			catch (Exception ex)
			{
                LogTracer.WriteException("DeviceTemplateManager.DeserializeTemplate Error: ", ex);
				throw new ApplicationException(ex.Message);
			}
			
			return template;
		}
		
		public DeviceTemplate LoadTemplate(string filePath)
		{
            DeviceTemplate template = null;

			try
			{
				// The nested try/finally closes the file on both success and failure, and the
				// outer catch still logs and wraps any error.
				TextReader reader = new StreamReader(filePath);

				try
				{
					FXDeviceTemplateData fxTemplateData = _deserializeTemplateData(reader);
                    template = new DeviceTemplate();
                    template.LoadTemplateData(fxTemplateData);

                    template.TemplateName = _getTemplateName(filePath);

                    LogTracer.WriteMessage(Utilities.GetTextFromKey(_rsM, eLocalization.KEY_TEMPLATE_LOADED_LOGGER.ToString()) + filePath);			
				}
				finally
				{
					reader.Close();
				}
			}
			catch (Exception ex)
			{
                LogTracer.WriteException("DeviceTemplateManager.LoadTemplate Error: ", ex);
				throw new ApplicationException(ex.Message);
			}
			
			return template;
		}

        /// <summary>
        /// Cuts everything from the last '.' and then everything up to the last backslash, e.g.
        /// "C:\T\pump.v1.xml" gives "C:\T\pump.v1" and then "pump.v1"; only '\' is treated as a
        /// separator.
        /// </summary>
        private string _getTemplateName(string fileName)
        {
            string templateName = fileName;
            int pos = fileName.LastIndexOf('.');

            if (pos >= 0)
                templateName = templateName.Substring(0, pos);

            pos = templateName.LastIndexOf('\\');

            if (pos >= 0)
                templateName = templateName.Substring(pos + 1, templateName.Length - (pos + 1));

            return templateName;
        }
		
		private FXDeviceTemplateData _deserializeTemplateData(XmlReader reader)
		{
			FXDeviceTemplateData fxTemplateData = null;
			XmlSerializer ser = new XmlSerializer(typeof(FXDeviceTemplateData));
			fxTemplateData = (FXDeviceTemplateData)ser.Deserialize(reader);
			
			return fxTemplateData;
		}
		
		/// <summary>
		/// Same as the XmlReader overload, but for the StreamReader opened by LoadTemplate.
		/// </summary>
		private FXDeviceTemplateData _deserializeTemplateData(TextReader reader)
		{
			FXDeviceTemplateData fxTemplateData = null;
			XmlSerializer ser = new XmlSerializer(typeof(FXDeviceTemplateData));
			fxTemplateData = (FXDeviceTemplateData)ser.Deserialize(reader);
			
			return fxTemplateData;
		}
		
		private void _serializeTemplateData(FXDeviceTemplateData fxTemplateData, TextWriter writer)
		{
			XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
			// Mapping the empty prefix to the empty namespace stops XmlSerializer from adding the
			// default xsi and xsd namespace declarations to the root element.
			ns.Add(String.Empty, String.Empty);
			XmlSerializer ser = new XmlSerializer(typeof(FXDeviceTemplateData));
			ser.Serialize(writer, fxTemplateData, ns);
		}
		
		private void _serializeTemplateData(FXDeviceTemplateData fxTemplateData, XmlWriter writer)
		{
			XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
			ns.Add(String.Empty, String.Empty);
			XmlSerializer ser = new XmlSerializer(typeof(FXDeviceTemplateData));
			ser.Serialize(writer, fxTemplateData, ns);
		}
	}
}
