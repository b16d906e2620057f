/*
 * A notification tag holding FwName, ToolName and a description, all as read-only strings.
 */
using System;
using JALBERIO.Common.Services;

namespace JALBERIO.Common.Events
{
    public interface INotificationTag
    {
        String FwName { get; }
        String ToolName { get; }
        String Description { get; }
    }
}
