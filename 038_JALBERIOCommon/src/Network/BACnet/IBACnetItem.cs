/*
 * Models BACnet points and the objects linked to them. Each IBACnetItem has a point key, a
 * direction, a type and a value, and it lists the IObjectInfo entries connected to it.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Network.BACnet
{
    public interface IObjectInfo
    {
        #region Properties
        string ID { get; }
        string Name { get; }
        string ApplicationObjectKey { get; }
        #endregion
    }

    public interface IBACnetItem
    {
        #region Properties
        string PointKey { get; }
        string Name { get; }
        eDirection Direction { get; }
        bool IsPermanent { get; }
        IType Type { get; }
        IValue Value {get;}
        /// <summary>
        /// Each entry names a linked object by its ID, its name and its application object key.
        /// </summary>
        List<IObjectInfo> ConnectedObjects { get; }
        #endregion
    }
}
