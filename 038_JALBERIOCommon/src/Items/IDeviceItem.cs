/*
 * An internal item with a settable position index and flags for exported and for having a
 * producer.
 */
using System;

namespace JALBERIO.Common.Items
{
    public interface IDeviceItem : IInternalItem
    {
        Int16 PositionIndex { get; set; }
        bool IsExported { get; }
        bool HasProducer { get; }
    }
}
