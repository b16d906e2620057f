/*
 * Converts lists of watched controllers and watched objects into the FXWatchedDevicesData and
 * FXWatchedObjectsData containers and writes them to XML with XmlSerializer, and reads those
 * containers back from XML. The list overloads copy the identifying fields of each item into an
 * array, then pass the container to the matching container overload, which does the writing. The
 * class keeps no state between calls, and the caller owns the XmlWriter and XmlReader.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;


namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    internal class WatchSerializationManager
    {
        #region Public Methods

        public WatchSerializationManager()
        {
        }

        /// <summary>
        /// Builds one WatchedDevice per controller, in list order, and passes the filled array to
        /// the container overload. An empty list writes nothing at all, not even an empty root
        /// element.
        /// </summary>
        public void SerializeWatchDevices(List<IController> list, XmlWriter writer)
        {
            try
            {
                if (list.Count > 0)
                {
                    FXWatchedDevicesData data = new FXWatchedDevicesData();

                    data.Items = new WatchedDevice[list.Count];
                    int i = 0;
                    foreach (IController controller in list)
                    {
                        data.Items[i] = new WatchedDevice();
                        data.Items[i].Name = controller.Name;
                        data.Items[i].PhysicalAddress = controller.MacAddress;
                        // DeviceId is stored as its string form, so readers of the XML get text
                        // rather than the original typed value.
                        data.Items[i].DeviceId = controller.DeviceId.ToString();
                        data.Items[i].NetworkNumber = controller.NetworkNumber;

                        i++;
                    }
                    SerializeWatchDevices(data, writer);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Writes the container as one XML element tree to the given writer.
        /// </summary>
        public void SerializeWatchDevices(FXWatchedDevicesData data, XmlWriter writer)
        {
            try
            {
                // An empty prefix mapped to an empty namespace stops XmlSerializer from adding the
                // default xsi and xsd declarations to the root element.
                XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                ns.Add(string.Empty, string.Empty);
                XmlSerializer ser = new XmlSerializer(typeof(FXWatchedDevicesData));
                ser.Serialize(writer, data, ns);

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Returns the container built from the reader's current element. If the XML does not match
        /// FXWatchedDevicesData, XmlSerializer throws InvalidOperationException, which is passed on
        /// to the caller.
        /// </summary>
        public FXWatchedDevicesData DeseralizeWatchedDevicesData(XmlReader reader)
        {
            FXWatchedDevicesData data = null;
            try
            {
                XmlSerializer settings = new XmlSerializer(typeof(FXWatchedDevicesData));
                data = (FXWatchedDevicesData)settings.Deserialize(reader);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return data;       
        }

        /// <summary>
        /// Works like the device list overload, but each entry also copies the name, address, id
        /// and network of the object's owning controller. Every object's Owner must be non-null,
        /// because its properties are read without a check.
        /// </summary>
        public void SerializeWatchObjects(List<ICommProObject> list, XmlWriter writer)
        {
            try
            {
                if (list.Count > 0)
                {
                    FXWatchedObjectsData data = new FXWatchedObjectsData();

                    data.Items = new WatchedObject[list.Count];
                    int i = 0;
                    foreach (ICommProObject obj in list)
                    {
                        data.Items[i] = new WatchedObject();
                        data.Items[i].Name = obj.Name();
                        // The object's type is kept only as text from ToString.
                        data.Items[i].Type  = obj.Type().ToString();
                        IController cont = obj.Owner;
                        data.Items[i].DeviceName = cont.Name;
                        data.Items[i].DeviceAddress = cont.MacAddress;
                        data.Items[i].DeviceId = cont.DeviceId.ToString();
                        data.Items[i].DeviceNetwork  = cont.NetworkNumber; 

                        i++;
                    }
                    SerializeWatchObjects(data, writer);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public void SerializeWatchObjects(FXWatchedObjectsData data, XmlWriter writer)
        {
            try
            {
                // Same empty namespace mapping as the device writer, so both outputs have bare
                // root elements.
                XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                ns.Add(string.Empty, string.Empty);
                XmlSerializer ser = new XmlSerializer(typeof(FXWatchedObjectsData));
                ser.Serialize(writer, data, ns);

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Reads back what the object writer produced, and a mismatched root raises the same
        /// serializer exception.
        /// </summary>
        public FXWatchedObjectsData DeseralizeWatchedObjectsData(XmlReader reader)
        {
            FXWatchedObjectsData data = null;
            try
            {
                XmlSerializer settings = new XmlSerializer(typeof(FXWatchedObjectsData));
                data = (FXWatchedObjectsData)settings.Deserialize(reader);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return data;
        }
        #endregion

    }
};
