/*
 * Writes controllers to XML when a site is saved. XmlSiteDefinition holds the element and
 * attribute names. ControllerSaveVisitor is applied to each controller and writes one Controller
 * element with its identity, address, status and segmentation attributes. Once the controller's
 * profile has been explored, it also writes a ProfileObjects child that lists each object with its
 * watch state and polling rate, plus a checksum over the object list. The caller supplies the
 * XmlWriter and any enclosing elements, and each visit writes one complete element.
 */
using System;
using System.Text;
using System.Xml;
using IO = System.IO;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;
using JALBERIO.FXCommProBacNet.Engine.Watch;
using JALBERIO.FxCommProBACnet.Driver;

namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    /// <summary>
    /// Element and attribute names used in the saved XML. Changing a value changes the file format.
    /// </summary>
    internal class XmlSiteDefinition
    {
        public const string XML_EL_CONTROLLER = "Controller";
        public const string XML_EL_PROFILEOBJECTS = "ProfileObjects";
        public const string XML_EL_OBJECT = "Object";

        public const string XML_AT_MAC = "Mac";
        public const string XML_AT_NETWORK_NUMBER = "NetworkNumber";
        public const string XML_AT_CONTROLLERSTATUS = "ControllerStatus";
        public const string XML_AT_SEGMENTATION_MODE = "SegmentationMode";
        public const string XML_AT_FX = "Fx";
        public const string XML_AT_CONTROLLER_NAME = "Name";
        
        public const string XML_AT_PROFILE_EXPLORED = "ProfileExplored";
        public const string XML_AT_PROFILE_CHKSUM = "ProfileCheckSum";
        public const string XML_AT_DEVICEID = "DeviceId";

        public const string XML_AT_OBJECT_ID = "Id";
        public const string XML_AT_OBJECT_WATCHED = "watched";
        public const string XML_AT_OBJECT_TYPE = "Type";
        public const string XML_AT_OBJECT_INSTANCE = "Instance";
        public const string XML_AT_OBJECT_NAME = "Name";
        public const string XML_AT_OBJECT_POLLTIME = "PollTime";

    }

    internal class ControllerSaveVisitor : IVisitor<IController>
    {
        string _name = string.Empty;
        XmlWriter _writer;
        IWatchManager _watchManager;

        public ControllerSaveVisitor(XmlWriter w, IWatchManager watchManager)
        {
            _watchManager = watchManager;
            _writer = w;
        }

        #region IVisitor<Controller> Members

        public virtual void Visit(IController controller)
        {
            // The element is opened before any attribute is written. The nested profile data must
            // follow all attributes, because an XmlWriter cannot add attributes after child
            // content.
            _writer.WriteStartElement(XmlSiteDefinition.XML_EL_CONTROLLER);

            // -1 is written for any controller that is not an FxController, since only that type
            // exposes a FamilyID.
            string val = "-1";
            FxController fxController = controller as FxController;
            if(fxController!=null)
            {
                val = fxController.FamilyID.ToString();
            }
            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_FX, val);

            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_DEVICEID, controller.DeviceId.ToString());
            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_MAC, controller.MacAddress.ToString());
            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_CONTROLLER_NAME, controller.Name);
            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_NETWORK_NUMBER, controller.NetworkNumber.ToString());

            // The status and segmentation attributes hold the stored property value strings read
            // from the device object, written without conversion.
            string controllerStatusValue = controller.DeviceObject()[eBACnetPropertyIdentifier.SystemStatus].Value;


            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_CONTROLLERSTATUS, controllerStatusValue);

            string segmentation = controller.DeviceObject()[eBACnetPropertyIdentifier.SegmentationSupported].Value;
            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_SEGMENTATION_MODE, segmentation);
            
            // A controller whose profile is not explored gets no ProfileObjects child at all.
            if (controller.IsProfileExplored == true)
            {
                _saveProfileData(controller);
            }

            _writer.WriteEndElement();
        }

        /// <summary>
        /// Virtual, so a subclass can write the profile in another form while Visit keeps the
        /// surrounding Controller element.
        /// </summary>
        protected virtual void _saveProfileData(IController controller)
        {
            _writer.WriteStartElement(XmlSiteDefinition.XML_EL_PROFILEOBJECTS);

            // The checksum goes on the ProfileObjects element itself, ahead of the Object
            // children.
            Int32 chksum = _calculateProfileObjectChkSum(controller.Objects());
            _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_PROFILE_CHKSUM, chksum.ToString());

            IObjectRepository repository = controller.Objects();
            for (int index = 0; index < repository.Count(); index++)
            {
                _writer.WriteStartElement(XmlSiteDefinition.XML_EL_OBJECT);

                _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_OBJECT_ID, repository.Object(index).BACnetObjectIdentifier().ToString());
                _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_OBJECT_TYPE, repository.Object(index).Type().ToString());
                // The instance number is derived from the object identifier through BACnetUtility,
                // so it always agrees with the Id attribute.
                _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_OBJECT_INSTANCE,
                    BACnetUtility.GetObjInstanceFromObjIdentifier(repository.Object(index).BACnetObjectIdentifier()).ToString());
                _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_OBJECT_NAME, repository.Object(index).Name());
                // Written as bool.ToString(), that is "True" or "False".
                bool watch = _watchManager.isUnderWatch(repository.Object(index));
                _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_OBJECT_WATCHED, watch.ToString());
                string pollTimeValue = repository.Object(index).PollingRate.ToString();
                _writer.WriteAttributeString(XmlSiteDefinition.XML_AT_OBJECT_POLLTIME, pollTimeValue);

                _writer.WriteEndElement();
            }

            _writer.WriteEndElement();
        }

        /// <summary>
        /// Concatenates each object's ObjectIdentifier property value string and hashes the whole
        /// string. The same objects in a different order produce a different value.
        /// </summary>
        private Int32 _calculateProfileObjectChkSum(IObjectRepository rep) // not in the interface
        {
            Int32 chksum = 0;
            StringBuilder stringBuilder = new StringBuilder();
            for (int index = 0; index < rep.Count(); index++)
            {
                stringBuilder.Append(rep.Object(index)[eBACnetPropertyIdentifier.ObjectIdentifier].Value);
            }
            chksum = stringBuilder.ToString().GetHashCode();
            return chksum;
        }

        #endregion

        #region IVisitor Members

        /// <summary>
        /// Always false, so this visitor never reports itself as done.
        /// </summary>
        public bool HasCompleted
        {
            get
            {
                return false;
            }
        }

        #endregion
    }

}
