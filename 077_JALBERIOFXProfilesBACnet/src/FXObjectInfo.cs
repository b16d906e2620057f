/*
 * Base of the object info classes: at construction it copies an FX object's user name, its
 * firmware ID as text and its key, and builds a dotted complete name from the macros that enclose
 * it. Subclasses fill _refOutputKey and _refInputKey, which start empty, and ParentDeviceName also
 * starts empty until its internal setter is used. Every value is exposed only through explicit
 * IFXObjectInfo implementations.
 */
using System;

using JALBERIO.Common.Objects;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Profiles.BACnet
{
    /// <summary>
    /// Identity of an FX object that BACnet objects map to; the subclasses fill the link keys from
    /// the object's connections.
    /// </summary>
    [Serializable]
    internal abstract class FXObjectInfo : IFXObjectInfo
    {
        /// <summary>
        /// Protected so that subclass constructors can set them; they stay empty if a subclass
        /// leaves them alone.
        /// </summary>
        protected string _refOutputKey = string.Empty;
        protected string _refInputKey = string.Empty;

        private string _objectName;
        private string _completeName;
        private string _objectId;
        private string _objectKey;
        private string _parentDeviceName = string.Empty;

        internal FXObjectInfo(INativeObject obj)
        {
            _objectName = obj.UserName;
            _objectId = obj.FwID.ToString();
            _objectKey = obj.Key;

            // The names of the macros holding the object, outermost first.
            _completeName = obj.UserName;
            // Example: object "T1" in macro "Zone" inside macro "Plant" gives "Zone.T1" after the
            // first pass and "Plant.Zone.T1" after the second, when MacroContainer becomes null.
            for (IMacroObject macro = obj.MacroContainer; macro != null; macro = macro.MacroContainer)
            {
                _completeName = macro.UserName + "." + _completeName;
            }
        }

        /// <summary>
        /// The setter is the only way to change this value after construction.
        /// </summary>
        internal string ParentDeviceName
        {
            get { return _parentDeviceName; }
            set { _parentDeviceName = value; }
        }

        #region IFXObjectInfo

        string IFXObjectInfo.ObjectName
        {
            get { return _objectName; }
        }

        string IFXObjectInfo.CompleteName
        {
            get { return _completeName; }
        }

        string IFXObjectInfo.ObjectId
        {
            get { return _objectId; }
        }

        string IFXObjectInfo.ObjectKey
        {
            get { return _objectKey; }
        }

        string IFXObjectInfo.ParentDeviceName
        {
            get { return _parentDeviceName; }
        }

        string IFXObjectInfo.RefOutputKey
        {
            get { return _refOutputKey; }
        }

        string IFXObjectInfo.RefInputKey
        {
            get { return _refInputKey; }
        }
        #endregion
    }
}
