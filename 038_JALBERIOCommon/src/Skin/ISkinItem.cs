/*
 * Describes a skin item by GUID, name, direction, permanence flag, type and subtype strings,
 * physical name and per-protocol references, along with a scope.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Skin
{
    /// <summary>
    /// Values start at 1, so default(eSkinItemScope) is 0 and matches no named member.
    /// </summary>
    public enum eSkinItemScope
    {
        NETWORK = 1,
        INTERNAL = 2,
        DEVICE = 3,
    }

    public interface ISkinItem : IOverridableItem
    {
        #region Data

        #region Properties

        string GUID { get; }

        string Name { get; }
        eDirection Direction { get; }
        Boolean IsPermanent { get; }

        String SkinType { get; }
        String SubType { get; }

        String Physical { get; }

        String ExpressRef { get; }
        String LONRef { get; }
        String N2Ref { get; }
        String BACNetRef { get; }

        /// <summary>
        /// Holds child skin items, so one item can contain a nested tree of fields.
        /// </summary>
        IReadOnlyList<ISkinItem> Fields { get; }

        eSkinItemScope Scope { get; }

        #endregion

        #endregion
    }
}
