/*
 * Defines the writing and polling modes and a room sensor object item that carries them, along
 * with a byte N2 object number in the range 0 to 255.
 */
using JALBERIO.Common.Types;
using JALBERIO.Common.Events;

namespace JALBERIO.Common.Items
{
    public enum eWritingMode
    {
        Write=0,
        Override,
        Disable
    }

    /// <summary>
    /// Values 0 to 3 line up with eMode's NoPoll, Cov, Slow and Fast, so casting SlowPoll (2) gives
    /// eMode.Slow.
    /// </summary>
    public enum ePollingMode
    {
        NoPoll = 0,
        OnValueChange,
        SlowPoll,
        FastPoll
    }

    public interface IRoomSensorObjItem : IObjectItem
    {
        #region Properties
        byte N2ObjNumber { get; }
        eWritingMode WritingMode { get; }
        ePollingMode PollingMode {get; }
        #endregion
    }
}
