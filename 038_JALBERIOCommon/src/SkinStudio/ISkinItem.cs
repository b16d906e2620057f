/*
 * Models skin items as a tree. Each ISkinItem has a scope, reference strings for each protocol and
 * a Fields list of child items, and ISkinProfile holds the top-level list.
 */
using System.Collections.Generic;
using JALBERIO.Common.Types;
using JALBERIO.Common.SkinStudio;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.Common.SkinStudio
{
    /// <summary>
    /// Numbering starts at 1, so an unset value of 0 matches no member.
    /// </summary>
    public enum eSkinItemScopes 
    {
        NETWORK = 1,
        INTERNAL = 2,
        DEVICE = 3
    }

    public interface ISkinItem : IOverridableItem
    {
        #region	Properties
        string GUID { get; } 
        string Name { get; }
        eDirection Direction { get; }
        bool IsPermanent { get; }
        string SkinType { get; }
        string SubType { get; }
        string Physical { get; }
        string ExpressRef { get; }
        string LONRef { get; }
        string N2Ref { get; }
        string BACNetRef { get; }        
        /// <summary>
        /// Child items of the same interface, which makes a structured item a tree.
        /// </summary>
        List<ISkinItem> Fields { get; }
        eSkinItemScopes Scope { get; }
        #endregion
    }
}
namespace JALBERIO.Common.SkinStudio
{
    public interface ISkinProfile
    {
        #region Properties
        List<ISkinItem> SkinItems { get; }
        #endregion
    }
}
