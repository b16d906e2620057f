/*
 * Implements a macro: an application object that contains other application objects, graphic
 * objects and continuations, and exposes inputs, outputs and attributes of its own through its
 * profile. Sizes, object counts, export text, key resets and the mandatory-connection check all
 * walk the contained objects. When a contained object is itself a macro, these methods recurse
 * into it. The Load methods replace whole collections at once, while the Add and Remove methods
 * change them one item at a time. Statistics are not serialized and are rebuilt on first access.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Drawing;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.FX.Objects
{
    [Serializable]
    public class MacroObject : AppObject, IMacroObject, IMacroObjectExt, IContainerElement
    {
        private IAppObjects m_AppObjects;
        private IList<IGraphicObject> m_oGraphicObjectList;
        private IContinuations m_Continuation;
        private string m_Guuid;
        private IBaseDevice m_Device;
        [NonSerialized]
        private IContainerElementStatistics m_oStatistics;

        /// <summary>
        /// Chains through the four-argument constructor with name "Macro", an empty description,
        /// software ID "O_Macro" and no firmware dimension.
        /// </summary>
        public MacroObject() : this ("Macro", "")
        {

        }

        public MacroObject(string Name, string Description)
            : this(Name, Description, "O_Macro", null)
        {
        }

        /// <summary>
        /// Starts with empty inner-object, graphic and continuation collections and a fresh
        /// profile. The FwDimension argument is not passed on; the base constructor always receives
        /// null.
        /// </summary>
        public MacroObject(string sName, string Description, string sSWId, IFwDimension FwDimension)
            :base (sName, Description, sSWId, null)
        {
            m_oGraphicObjectList = new List<IGraphicObject>();
            m_Continuation = new Continuations();
            
            m_AppObjects = new AppObjects();
            moObjProfile = new ObjectProfile();

        }

        public bool ContainsFailRel
        {
            get
            {
                if (m_AppObjects != null && ((AppObjects)m_AppObjects).ContainsFailRel)
                {
                    return (true);
                }
                return (false);
            }
        }

        /// <summary>
        /// Counts the native objects contained at any depth. A nested macro adds its own count
        /// rather than counting as one. For example, two native objects plus a macro holding three
        /// give 5. Objects that are neither kind add nothing.
        /// </summary>
        public short ObjectsNumber
        {
            get
            {
                short shorNumber = 0;
                foreach (AppObject oAppObject in m_AppObjects)
                {
                    if (oAppObject is NativeObject)
                    {
                        shorNumber++;
                    }
                    else if (oAppObject is MacroObject)
                    {
                        MacroObject oMacroObject = (MacroObject)oAppObject;
                        shorNumber += oMacroObject.ObjectsNumber;
                    }
                }
                return shorNumber;
            }
        }

        public override string Export()
        {
            StringBuilder oSB = new StringBuilder();
            foreach (AppObject oAppObject in m_AppObjects)
            {
                oSB.Append(oAppObject.Export());
            }
            return oSB.ToString();
        }

        /// <summary>
        /// Returns true as soon as any inner object returns true. It also returns true when any of
        /// this macro's own mandatory inputs has no external connection. It returns false only when
        /// none of these holds.
        /// </summary>
        public override bool MandatoryConnected()
        {
            if (m_AppObjects != null)
            {
                foreach (AppObject oAppObject in m_AppObjects)
                {
                    if (oAppObject.MandatoryConnected())
                    {
                        return true;
                    }
                }
            }

            if (base.Inputs != null) 
            {
                foreach (Items.Input oInput in base.Inputs)
                {
                    if (oInput.IsMandatory && !oInput.ExternalConnected)
                    {
                        return true;
                    }
                }
            }

            return false;
        }
        

        /// <summary>
        /// Rebuilds the key of each interface item as the macro's key plus a section tag and the
        /// last segment of the item's old key. For example, with macro key "M1", an input whose key
        /// was "X\RIN\In1" becomes "M1\RIN\In1". The macro's own items are rewritten first, and
        /// then each contained object resets its keys recursively.
        /// </summary>
        public override void ResetAllInnerKeys()
        {
            string sCompleteKey = this.Key;
            string sKeyEnding = "";
            if (this.Inputs!=null) 
            {
                foreach (FX.Objects.Items.ObjectItem item in this.Inputs) 
                {
                    sKeyEnding = this.pGetPreviousRightSideKey(item);
                    item.Key = sCompleteKey + "\\RIN\\" + sKeyEnding;
                    
                }
            }
            if (this.Outputs!=null) 
            {
                foreach (FX.Objects.Items.ObjectItem item in this.Outputs) 
                {
                    sKeyEnding = this.pGetPreviousRightSideKey(item);
                    item.Key = sCompleteKey + "\\ROU\\" + sKeyEnding;
                }
            }
            if (this.Attributes!=null) 
            {
                foreach (FX.Objects.Items.ObjectItem item in this.Attributes) 
                {
                    sKeyEnding = this.pGetPreviousRightSideKey(item);
                    item.Key = sCompleteKey + "\\ATT\\" + sKeyEnding;
                }
            }

            foreach (AppObject oAppObject in this.AppObjects)
            {
                oAppObject.ResetAllInnerKeys();
            }
        }

        /// <summary>
        /// Returns the text after the last backslash of the item's key. When the key has no
        /// backslash, or its only backslash is the first character (LastIndexOf gives -1 or 0), the
        /// item's name is used instead. For example, key "A\B\In1" gives "In1", while key "\In1"
        /// gives the item name.
        /// </summary>
        private string pGetPreviousRightSideKey(FX.Objects.Items.ObjectItem oItem)
        {
            string sPreviousRightSideKey = oItem.Name;
            string sKey = oItem.Key;
            int nPosInit = sKey.LastIndexOf("\\");
            if (nPosInit>0)
            {
                sPreviousRightSideKey = sKey.Substring(nPosInit + 1);
            }
            return (sPreviousRightSideKey);
        }

        public void LoadObjects(AppObjects appObjs)
        {
            m_AppObjects = appObjs;
        }

        /// <summary>
        /// Sums the CDB size of native objects, recursing into nested macros. Any database type
        /// other than CDB gives 0. Each native size is cast to short before it is added.
        /// </summary>
        public short CalculateDimension(eFwDBType dbType)
        {
            short size = 0;
            if (dbType == eFwDBType.CDB)
            {
                foreach (AppObject oAppObject in m_AppObjects)
                {
                    if (oAppObject is NativeObject)
                    {
                        NativeObject oNativeObject = (NativeObject)oAppObject;
                        size += (short)oNativeObject.FwDimension.CDB;
                    }
                    else if (oAppObject is MacroObject)
                    {
                        MacroObject oMacroObject = (MacroObject)oAppObject;
                        size += oMacroObject.CalculateDimension(dbType);
                    }
                }
            }

            return size;
        }

        #region "IMacroObject Members"

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObject> AppObjects
        {
            get { return m_AppObjects; }
        }

        public void LoadGraphicObjects(System.Collections.Generic.IList<JALBERIO.Common.Drawing.IGraphicObject> oGraphicObjectList)
        {
            m_oGraphicObjectList = oGraphicObjectList;
        }
        
        public IContinuations Continuations
        {
            get { return m_Continuation; }
        }

        /// <summary>
        /// Wraps the inner-object list in a new ReadOnlyList on every call, so it exposes the
        /// elements as IApplicationElement.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationElement> AppElements
        {
            get { return new ReadOnlyList<IApplicationElement>(m_AppObjects); }
        }

        public IList<IGraphicObject> GraphicElements
        {
            get { return m_oGraphicObjectList; }
        }

        /// <summary>
        /// Sets the object's Container to this macro after adding it. RemoveInternalObject only
        /// removes the object from the list.
        /// </summary>
        public void AddInternalObject(IApplicationElement obj)
        {
            m_AppObjects.Add((IAppObject)obj);
            obj.Container = this;
        }

        public void RemoveInternalObject(IApplicationElement obj)
        {
            m_AppObjects.Remove((IAppObject)obj);
        }

        /// <summary>
        /// Sorts the item into the profile's inputs or outputs by interface. Anything that is
        /// neither is added as an attribute. The item must be an ObjectItem, because it is given
        /// this macro as its container.
        /// </summary>
        public void AddInterfacePoint(IApplicationItem item)
        {

            if (item is IInput)
            {
                Profile.Inputs.Add(item as IInput);
            }
            else if (item is IOutput)
            {
                Profile.Outputs.Add(item as IOutput); 
            }
            else
            {
                Profile.Attributes.Add(item as IAttribute);
            }
            (item as FX.Objects.Items.ObjectItem).SetContainerObject(this);
        }

        /// <summary>
        /// Mirrors AddInterfacePoint: the item is removed from the matching profile list and its
        /// container object is cleared.
        /// </summary>
        public void RemoveInterfacePoint(IApplicationItem item)
        {
            if (item is IInput)
            {
                Profile.Inputs.Remove((IInput)item);
            }
            else if (item is IOutput)
            {
                Profile.Outputs.Remove((IOutput)item);
            }
            else
            {
                Profile.Attributes.Remove((IAttribute)item);
            }

            (item as FX.Objects.Items.ObjectItem).SetContainerObject(null);
        }

        public void AddGraphicObject(IGraphicObject obj)
        {
            m_oGraphicObjectList.Add(obj);
        }

        public void RemoveGraphicObject(IGraphicObject obj)
        {
            m_oGraphicObjectList.Remove(obj);
        }

        public void LoadContinuations(IContinuations oContinuations)
        {
            m_Continuation = oContinuations;
        }

        #endregion "IMacroObject Members"


        public void LoadStatistics(IContainerElementStatistics oStatistics)
        {
            m_oStatistics = oStatistics;
        }

        /// <summary>
        /// Created lazily from this macro when nothing was loaded. Because the field is not
        /// serialized, a deserialized macro gets new statistics on first access.
        /// </summary>
        public IContainerElementStatistics Statistics
        {
            get 
            {
                if (m_oStatistics == null)
                {
                    m_oStatistics = new ContainerElementStatistics(this);
                }
                return m_oStatistics; 
            }
        }

        #region IMacroObjectExt Members

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAppObjectExt> IMacroObjectExt.AppObjects
        {
            get
            {
                return new ReadOnlyList<IAppObjectExt>(m_AppObjects);
            }
        }

        #endregion

        public IBaseDevice Device
        {
            get
            {
                return m_Device;
            }
        }

        public string GUUID
        {
            get { return m_Guuid; }
            set { m_Guuid = value; } 
        }
    }
}
