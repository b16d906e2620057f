/*
 * Base context menu for one or more watched BACnet objects. It adds an "invalid value" command and
 * a "relinquish" command only when exactly one object is selected and the chosen property and
 * object type allow it. Item captions come from BACnetResourcesManager through enum-name keys.
 * Both constructors call the virtual CreateContextMenu, so subclasses can replace the item set,
 * but their override then runs before the subclass constructor body has assigned its own fields.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.Watch;

namespace JALBERIO.FXCommProBacNet.UI.Application.ContextMenu
{
    class PropertyContextMenu : CommProContextMenu
    {
        /// <summary>
        /// Receives the write and relinquish requests made by the click handlers.
        /// </summary>
        protected IObjectManager _objectManager;
        protected List<ICommProObject> _objects;
        /// <summary>
        /// The property that the commands act on. The list constructor always uses the first
        /// object's PresentValue, and leaves this null for an empty list.
        /// </summary>
        protected BACnetProperty _bacnetProperty;

        /// <summary>
        /// The member names are the resource keys for the captions.
        /// </summary>
        protected enum eReleasePropertyCtxMenuOperation
        {
            KEY_INVALID_VALUE = 0,
            KEY_RELINQUISH = 1,
            KEY_CHANGE_POLLING_RATES = 2,
            KEY_REMOVE = 3
        }

        /// <summary>
        /// propId is cast to eBACnetPropertyIdentifier to choose which property of the single
        /// object the menu targets.
        /// </summary>
        public PropertyContextMenu(IObjectManager objectManager, ICommProObject objCommPro, Int32 propId, LoggerCallback loggerCallBack)
            : base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _objectManager = objectManager;
            _objects = new List<ICommProObject>();
            _objects.Add(objCommPro);

            _bacnetProperty = objCommPro[(eBACnetPropertyIdentifier)propId];
            this.CreateContextMenu();
        }

        public PropertyContextMenu(IObjectManager objectManager, List<ICommProObject> objects, LoggerCallback loggerCallBack)
            : base(BACnetResourcesManager.Instance(), loggerCallBack)
        {
            _objectManager = objectManager;
            _objects = objects;

            if (objects.Count > 0)
            {
                _bacnetProperty = objects[0][eBACnetPropertyIdentifier.PresentValue];
            }

            CreateContextMenu();
        }

        protected virtual void CreateContextMenu()
        {
            _addSetInvalidValue();
            _addReleaseItem();
        }

        protected void _addReleaseItem()
        {
            // Both builders require exactly one object. That check also keeps _bacnetProperty from
            // being dereferenced when an empty list left it null.
            if (_objects.Count == 1)
            {
                bool bEnable = false;
                eBACnetObjectTypes eType = _objects[0].Type();

                // Relinquish applies only to PresentValue of the output and value types listed
                // below, and only if the object supports RelinquishDefault. For example, an AI's
                // PresentValue gets no relinquish item.
                if (_bacnetProperty.BACnetPropertyIdentifier == (uint)eBACnetPropertyIdentifier.PresentValue)
                {
                    switch (eType)
                    {
                        case eBACnetObjectTypes.AO:
                        case eBACnetObjectTypes.BO:
                        case eBACnetObjectTypes.AV:
                        case eBACnetObjectTypes.BV:
                        case eBACnetObjectTypes.MSV:
                            bEnable = true;
                            break;
                        default:
                            break;
                    }
                }

                if (bEnable && _objects[0][eBACnetPropertyIdentifier.RelinquishDefault].CommissioningQualifiers.IsSupported)
                {
                    string Key = Utilities.GetTextFromKey(_rsM, eReleasePropertyCtxMenuOperation.KEY_RELINQUISH.ToString());
                    ToolStripMenuItem cmdRelease = new ToolStripMenuItem(Key);
                    cmdRelease.Enabled = true;
                    cmdRelease.Image = Resources.Invalid;
                    cmdRelease.Click += this._actionReleaseProperty;
                    this.AddItemToContextMenu(ref cmdRelease);
                }
            }
        }

        protected void _addSetInvalidValue()
        {
            if (_objects.Count == 1)
            {
                eBACnetObjectTypes eType = _objects[0].Type();
                bool bEnable = false;

                // The invalid-value item has two routes. One is PresentValue of an AV that
                // supports both RelinquishDefault and PriorityArray. The other is COV_Increment of
                // an AO, AI or AV that supports COV_Increment and whose owner reports IsFx.
                if (_bacnetProperty.BACnetPropertyIdentifier == (uint)eBACnetPropertyIdentifier.PresentValue)
                {
                    bEnable = (eType == eBACnetObjectTypes.AV &&
                        _objects[0][eBACnetPropertyIdentifier.RelinquishDefault].CommissioningQualifiers.IsSupported &&
                        _objects[0][eBACnetPropertyIdentifier.PriorityArray].CommissioningQualifiers.IsSupported);
                }
                else if (_bacnetProperty.BACnetPropertyIdentifier == (uint)eBACnetPropertyIdentifier.COV_Increment)
                {
                    bEnable = ((eType == eBACnetObjectTypes.AO || 
                        eType == eBACnetObjectTypes.AI || 
                        eType == eBACnetObjectTypes.AV) &&
                        _objects[0][eBACnetPropertyIdentifier.COV_Increment].CommissioningQualifiers.IsSupported &&
                        _objects[0].Owner.IsFx());
                }

                if (bEnable)
                {
                    string Key = Utilities.GetTextFromKey(_rsM, eReleasePropertyCtxMenuOperation.KEY_INVALID_VALUE.ToString());
                    ToolStripMenuItem cmdOverride = new ToolStripMenuItem(Key);
                    cmdOverride.Enabled = true;
                    cmdOverride.Image = Resources.Overide;
                    cmdOverride.Click += this._actionAVInvalidValueProperty;
                    this.AddItemToContextMenu(ref cmdOverride);
                }
            }
        }

        protected void _actionReleaseProperty(object sender, EventArgs e)
        {
            // The override flag is cleared locally before the relinquish request is sent for the
            // same property.
            _bacnetProperty.CommissioningQualifiers.IsOverride = false;
            _objectManager.RelinquishObjectProperty(_objects[0], _bacnetProperty);
        }

        protected void _actionAVInvalidValueProperty(object sender, EventArgs e)
        {
            // The value is sent as text: the ToString form of float.NaN, written to whichever
            // property the menu was built for.
            string value = float.NaN.ToString();
            _objectManager.WriteObjectProperty(_objects[0], _bacnetProperty, value);
        }
    }
}
