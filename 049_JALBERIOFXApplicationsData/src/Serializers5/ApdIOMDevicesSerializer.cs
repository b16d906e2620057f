/*
 * Builds an "IomDevices" element for the IOM devices of the first device application. It first
 * collects every IExternalDeviceLinkedObject in the application's element tree. Then, for each
 * IOM, it keeps the objects whose RelatedDeviceKey equals that device's Key. Each device is
 * written as an IomDev element with its attributes, an IomObjects list for IIOMObject entries and
 * an IomInternalObjects list for IIOMVirtualObject entries. Returns null when there are no IOMs.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Utilities.Xml;
using System;
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
  public class ApdIOMDevicesSerializer : ApdApplicationPartSerializer
  {
    //************************************************************
    #region Methods

    public override XmlElement SerializePart(XmlDocument destDoc, IApplication oApplication)
    {
      XmlElement resultEl = null;
      // Only DeviceApplications[0] is read; that entry must exist, or indexing throws.
      if (oApplication.DeviceApplications[0].IOMs.Count > 0)
      {
        List<IExternalDeviceLinkedObject> iomObjects = new List<IExternalDeviceLinkedObject>();

        // The tree is walked once, and each device then filters the same list.
        pCollectIOMObjects(iomObjects, oApplication as IContainerElement);
        List<IExternalDeviceLinkedObject> devIomObjects;

        resultEl = destDoc.CreateElement("IomDevices");

        foreach (var oIOMDevice in oApplication.DeviceApplications[0].IOMs)
        {
          // Objects whose key matches no IOM are never written. Both lists under a device are
          // still added when it has no objects, and stay empty.
          devIomObjects = iomObjects.FindAll(ex => ex.RelatedDeviceKey == oIOMDevice.Key);
          
          XmlElement iomDevEl = XmlUtility.AddNode(destDoc, resultEl, "IomDev");
          iomDevEl.SetAttribute("Key", oIOMDevice.Key);
          iomDevEl.SetAttribute("SubType", oIOMDevice.Model.Model);
          iomDevEl.SetAttribute("ApplicationID", oIOMDevice.ApplicationId);
          iomDevEl.SetAttribute("FwVersion", oIOMDevice.FwVersion);
          iomDevEl.SetAttribute("UserName", oIOMDevice.Name);
          // Address is written in its ToString form.
          iomDevEl.SetAttribute("N2Address", oIOMDevice.Address.ToString());

          XmlElement IomObjectsEl = XmlUtility.AddNode(destDoc, iomDevEl, "IomObjects");
          pAddIOMObjects(destDoc, IomObjectsEl, devIomObjects);

          XmlElement IomVirtualObjectsEl = XmlUtility.AddNode(destDoc, iomDevEl, "IomInternalObjects");
          pAddIOMVirtualObjects(destDoc, IomVirtualObjectsEl, devIomObjects);
        }
      }

      return resultEl;
    }

    private void pAddIOMVirtualObjects(XmlDocument destDoc, XmlElement IomVirtualObjectsEl, List<IExternalDeviceLinkedObject> oIomObjects)
    {
      // Linked, IsOnCanvas and IsDisplayable are always written as "1". The casts require each
      // virtual object to also be an IApplicationElement.
      List<IExternalDeviceLinkedObject> iomVirtualObjects = oIomObjects.FindAll(ex => ex is IIOMVirtualObject);
      foreach (var item in iomVirtualObjects)
      {
        IIOMVirtualObject o = (IIOMVirtualObject)item;
        XmlElement el    = XmlUtility.AddNode(destDoc, IomVirtualObjectsEl, "IomInternalObj");
        el.SetAttribute("Key", o.ObjectKey);
        el.SetAttribute("SwID", ((IApplicationElement)o).SwID);
        el.SetAttribute("Channel", o.IOMChannel.ToString());
        el.SetAttribute("Linked", "1");
        el.SetAttribute("IsOnCanvas", "1");
        el.SetAttribute("IsDisplayable", "1");
        el.SetAttribute("ExtendedKey", ((IApplicationElement)o).Key);
      }
    }

    private void pAddIOMObjects(XmlDocument destDoc, XmlElement IomObjectsEl, List<IExternalDeviceLinkedObject> oIomObjects)
    {
      // Each IomObj is identified by its ObjectIndex, with the element Key as ExtendedKey.
      List<IExternalDeviceLinkedObject> iomObjs = oIomObjects.FindAll(ex => ex is IIOMObject);

      foreach (var item in iomObjs)
      {
        IIOMObject o = (IIOMObject)item;
        XmlElement el = XmlUtility.AddNode(destDoc, IomObjectsEl, "IomObj");
        el.SetAttribute("IomObjID", o.ObjectIndex.ToString());
        el.SetAttribute("ExtendedKey", o.Key);
      }
    }

    private void pCollectIOMObjects(List<IExternalDeviceLinkedObject> iomObjects, IContainerElement oContainer)
    {
      IExternalDeviceLinkedObject oIOMObj;
      foreach (var item in oContainer.AppElements)
      {
        // Nested containers are searched recursively, but a container itself is never added to the
        // list, even if it is a linked object.
        if (item is IContainerElement)
        {
          pCollectIOMObjects(iomObjects, (item as IContainerElement));
        }
        else
        {
          oIOMObj = (item as IExternalDeviceLinkedObject);
          if (oIOMObj != null)
          {
            iomObjects.Add(oIOMObj);
          }
        }
      }
    }
    #endregion
  }
}
