/*
 * Keeps an editable device template made of a name, a family ID, an application ID and an ordered
 * list of TemplateObject entries, each holding an object's name and type text. AddObject and
 * RemoveObject take an ICommProObject, and the two compatibility checks compare a device's family
 * and application against the stored IDs. LoadTemplateData and SaveTemplateData copy the name and
 * object list to and from an FXDeviceTemplateData. Clear resets every field but keeps the same
 * list instance.
 */
using System;
using System.Collections.Generic;

using JALBERIO.CommPro.UI;
using JALBERIO.CommPro.UI.Device;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Graphics;
namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    class DeviceTemplate
    {
        #region Fields
        private UInt16 _familyID;
        private String _templateName;
        private String _applicationID;
        private List<TemplateObject> _objectList;
        #endregion

        #region Constructors
        public DeviceTemplate()
        {
            _templateName = String.Empty;
            _applicationID = String.Empty;
            _objectList = new List<TemplateObject>();
        }
        #endregion

        #region Properties
        public UInt16 FamilyID
        {
            get { return _familyID; }
            set { _familyID = value; }
        }
        public String ApplicationID
        {
            get { return _applicationID;}
            set { _applicationID = value; }
        }
        /// <summary>
        /// Returns the live list, so any change a caller makes to it changes the template directly.
        /// </summary>
        public List<TemplateObject> ObjectList
        {
            get { return _objectList; }
        }
        public String TemplateName
        {
            get { return _templateName; }
            set { _templateName = value; }
        }
        #endregion

        #region Public methods

        public void Clear()
        {
            _templateName = String.Empty;
            _familyID = 0;
            _applicationID = String.Empty;
            _objectList.Clear();
        }

        public Boolean IsFamilyCompatible(UInt16 u16DeviceFamilyID)
        {
            // Both IDs are written as uppercase hex without padding (0x01A2 gives "1A2"), so equal
            // strings mean equal numbers.
            String sDevFamilyID = u16DeviceFamilyID.ToString("X");
            String sTemplateFamilyID = _familyID.ToString("X");
            Boolean blRes = false;

            if (sDevFamilyID.CompareTo(sTemplateFamilyID) == 0)
            {
                blRes = true;
            }

            return blRes;
        }

        public Boolean IsApplicationCompatible(String strAppID)
        {
            Boolean blRes = false;

            // strAppID is lowercased and then compared with the stored ID through CompareTo; a
            // null strAppID throws.
            if (strAppID.ToLower().CompareTo(_applicationID) == 0)
            {
                blRes = true;
            }

            return blRes;
        }

        public void AddObject(ICommProObject obj)
        {
            // No duplicate check is made, and the two-argument TemplateObject constructor leaves
            // the description empty.
            TemplateObject templateObj = new TemplateObject(obj.Name(), obj.Type().ToString());
            _objectList.Add(templateObj);
        }

        public Boolean RemoveObject(ICommProObject obj)
        {
            Boolean blRes = false;
            foreach (TemplateObject tmpObj in _objectList)
            {
                // Name and type are matched without regard to case, and only the first match is
                // removed.
                if (tmpObj.Name.ToLower() == obj.Name().ToLower() && tmpObj.Type.ToLower() == obj.Type().ToString().ToLower())
                {
                    _objectList.Remove(tmpObj);
                    blRes = true;
                    // The break must follow Remove, because continuing the foreach over the
                    // changed List would throw InvalidOperationException.
                    break;
                }
            }
            return blRes;
        }

        public void LoadTemplateData(FXDeviceTemplateData data)
        {
            // Only the name and the object list are read here; FamilyID and ApplicationID keep
            // their current values.
            _templateName = data.TemplateName;
            
            _objectList.Clear();
            // GetLength(0) is the array's length; a null Objects throws here, after the list has
            // already been cleared.
            for (int i = 0; i < data.Objects.GetLength(0); i++)
            {
                _objectList.Add(new TemplateObject(data.Objects[i].Name, data.Objects[i].Type, data.Objects[i].Description));
            }
        }

        public void SaveTemplateData(FXDeviceTemplateData data)
        {
            data.TemplateName = this._templateName;
            // The target's array is replaced rather than merged, and the entries keep the list's
            // order.
            data.Objects = new DeviceTemplateObjectsObject[_objectList.Count];

            for (int i = 0; i < _objectList.Count; i++)
            {
                data.Objects[i] = new DeviceTemplateObjectsObject();
                data.Objects[i].Name = _objectList[i].Name;
                data.Objects[i].Type = _objectList[i].Type;
                data.Objects[i].Description = _objectList[i].Description;
            }
        }
        #endregion
    }
}
