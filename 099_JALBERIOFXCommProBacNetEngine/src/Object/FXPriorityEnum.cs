namespace JALBERIO.FXCommProBacNet.Engine.Object
{
    /// <summary>
    /// BACnet write priorities (1 highest, 16 lowest); 8 is the manual operator level.
    /// </summary>
    public enum FXPriorityEnum
    {
        _8 = 8
    }
}
