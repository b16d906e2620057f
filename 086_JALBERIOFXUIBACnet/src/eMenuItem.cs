/*
 * Lists menu commands, each tied by its Enum attribute to readable text, such as "Expand All" for
 * ExpandAll.
 */
using System;
using JALBERIO.Common.Utilities;
namespace JALBERIO.FX.UI.BACnet
{
    public enum eMenuItem
    {
        [Enum("Expand All")]
        ExpandAll,
        [Enum("Collapse All")]
        CollapseAll,
        [Enum("Add")]
        Add,
        /// <summary>
        /// The trailing ellipsis is part of the stored text.
        /// </summary>
        [Enum("Add Range...")]
        AddRange,
        [Enum("Rename")]
        Rename,
        [Enum("Remove")]
        Remove,
        [Enum("Remove All")]
        RemoveAll,
        [Enum("Fast Map")]
        FastMap
    }
}
