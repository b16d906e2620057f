/*
 * Defines an external object that gathers a list of virtual child objects and presents their
 * inputs and outputs as its own. It also defines the virtual-object base and a keyed variant that
 * carries a channel number. On every read, IOMObject's Inputs and Outputs getters build fresh
 * lists. They walk InnerObjects and each child's own Inputs or Outputs, copy each item, and key
 * the copy as the child's ObjectKey, an underscore and the item name. Copies keep the original's
 * connections: an input copy takes the original's Source, and an output copy gets each of the
 * original's targets added. Attributes is always empty.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects
{
    [Serializable]
    public class IOMObject : ExternalObject, IIOMObject
    {
        /// <summary>
        /// Set to an empty list by the constructor, but the InnerObjects setter can replace it,
        /// even with null, which Inputs and Outputs treat as having no children.
        /// </summary>
        private IList<IIOMVirtualObject> m_InnerObjects;

        public IOMObject(string sName, string sDescription, Icon oIcon, string SwID, string sCategory, IFwDimension oFwDimension, short FwID, string sDeviceKey, int iObjIndex)
            : base(sName, sDescription, oIcon, SwID, sCategory, new FwDimension(), FwID, sDeviceKey, iObjIndex)
        {
            // The object starts hidden on the canvas; this field is inherited, since it is not
            // declared here.
            m_IsVisibleOnCanvas = false;
            m_InnerObjects = new List<IIOMVirtualObject>();
        }

        #region IIOMObject Members

        public IList<IIOMVirtualObject> InnerObjects
        {
            get { return m_InnerObjects; }
            set { m_InnerObjects = value; }
        }
        #endregion

        #region IAppObject Memebers
        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IInput> Inputs
        {
            get
            {
                // Copies are made anew on each read, so a property such as Key that is set on a
                // returned input is lost on the next read.
                List<IInput> inputList = new List<IInput>();

                // Each inner object is cast to IAppObject, so every entry must implement it or the
                // read throws InvalidCastException.
                if (m_InnerObjects != null)
                    foreach (IIOMVirtualObject oVirObj in m_InnerObjects)
                        foreach (IInput oInput in ((IAppObject)oVirObj).Inputs)
                        {
                            // The compatible list reaches the copy only in its string form,
                            // through the Input constructor.
                            string compatibleList = ((ITarget)oInput).CompatibleList.ToString();
                            // For a child with ObjectKey "IO1" and an input named "In", the copy's
                            // key becomes "IO1_In", which keeps same-named inputs of different
                            // children apart as long as their ObjectKeys differ.
                            IInput new_input = new Input(oInput.Name, oInput.IsVisible, compatibleList, oInput.IsMandatory);
                            ((ITarget)new_input).Source = ((ITarget)oInput).Source;
                            // prefix the key by adding the objectkey
                            new_input.Key = oVirObj.ObjectKey + "_" + oInput.Name;
                            inputList.Add(new_input);
                        }
                return new ReadOnlyList<IInput>(inputList);
            }
        }

        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAttribute> Attributes
        {
            get
            {
                // No attribute so far.
                List<IAttribute> attrbList = new List<IAttribute>();
                return new ReadOnlyList<IAttribute>(attrbList);
            }
        }

        public override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOutput> Outputs
        {
            get
            {
                List<IOutput> outputList = new List<IOutput>();

                if (m_InnerObjects != null)
                    foreach (IIOMVirtualObject oVirObj in m_InnerObjects)
                        foreach (JALBERIO.Common.Items.IOutput oOutput in ((IAppObject)oVirObj).Outputs)
                        {
                            JALBERIO.Common.Items.IOutput new_output = new Output(oOutput.Name, oOutput.Type, oOutput.IsVisible, (FWInfo)oOutput.FWInfo, oOutput.IsInternal, oOutput.IsUIWritable, oOutput.IsTypeDependent);
                            // The original's targets are added one by one to the copy, so the copy
                            // feeds the same targets.
                            foreach (ITarget oTarget in ((ISource)oOutput).Targets)
                                ((ISource)new_output).Targets.Add(oTarget);

                            // prefix the key by adding the objectkey
                            new_output.Key = oVirObj.ObjectKey + "_" + oOutput.Name;
                            // IsUIVisible is not a constructor argument, so it is copied
                            // separately after construction.
                            new_output.IsUIVisible = oOutput.IsUIVisible;
                            outputList.Add(new_output);

                        }
                return new ReadOnlyList<IOutput>(outputList);
            }
        }
        #endregion

        public void UpdateFwDimension()
        { }

    }



    /// <summary>
    /// Application object tied to a device through RelatedDeviceKey, with an IsUsed flag that
    /// starts false and is changed only by callers.
    /// </summary>
    [Serializable]
    public class VirtualObject : AppObject, IVirtualObject
    {
        private bool m_IsUsed;
        private string m_DeviceKey;

        public VirtualObject(string sName, string sDescription, string SwID, string sCategory, Icon oObjIcon, string sDevKey)
            : base(sName, sDescription, SwID, sCategory, oObjIcon, new FwDimension())
        {
            m_DeviceKey = sDevKey;
            m_IsUsed = false;
        }

        #region IVirtualObject Members

        public bool IsUsed
        {
            get { return m_IsUsed; }
            set { m_IsUsed = value; }
        }
        public string RelatedDeviceKey
        {
            get { return m_DeviceKey; }
            set { m_DeviceKey = value; }
        }

        public override bool MandatoryConnected()
        {
            bool isConnected = false;

            if (null != Inputs)
            {
                foreach (Input oInput in Inputs)
                {
                    if (oInput.IsMandatory && !oInput.ExternalConnected)
                        isConnected = true;
                }
            }
            return isConnected;
        }
        #endregion

        #region IExternalDeviceLinkedObject

        public override string Export()
        {
            return null;
        }
        #endregion
    }//class


    /// <summary>
    /// Adds an ObjectKey, which IOMObject uses as the prefix of the keys of this object's inputs
    /// and outputs, and an IOMChannel number that stays 0 until set.
    /// </summary>
    [Serializable]
    public class IOMVirtualObject : VirtualObject, IIOMVirtualObject
    {
        private string m_ObjKey;
        private int m_IOMChannel;

        public IOMVirtualObject(string sName, string sDescription, string SwID, string sCategory, Icon oObjIcon, string sDevKey, string sObjKey)
            : base(sName, sDescription, SwID, sCategory, oObjIcon, sDevKey)
        {
            m_ObjKey = sObjKey;
        }

        #region IOMVirtualObject Members
        public string ObjectKey
        {
            get { return m_ObjKey; }
            set { m_ObjKey = value; }
        }

        public int IOMChannel
        {
            get { return m_IOMChannel; }
            set { m_IOMChannel = value; }
        }
        #endregion
    }//class

    //namespace
}
