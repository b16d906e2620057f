/*
 * Network item wrapper that also carries the object info given at construction and exposes it
 * read-only through IFXBACnetItemExt; linking and typing come unchanged from FXBACnetItem.
 */
using System;

using FXIf =  JALBERIO.FX.Profiles.BACnet.Interfaces;

using JALBERIO.Common.Items;

namespace JALBERIO.FX.Profiles.BACnet
{
    [Serializable]
    class FXBACnetItemExt : FXBACnetItem, FXIf.IFXBACnetItemExt
    {
        #region Private

        private FXIf.IFXObjectInfo _fxObjInfo;

        FXIf.IFXObjectInfo FXIf.IFXBACnetItemExt.ObjectInfo
        {
            get { return _fxObjInfo; }
        }
	#endregion
        #region Constructor

        internal FXBACnetItemExt(INetworkItem netItem, FXIf.IFXObjectInfo fxObjInfo) : base(netItem)
        {
            _fxObjInfo = fxObjInfo;
        }
        #endregion
    }
}
