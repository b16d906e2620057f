namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Stop is zero, so an unset value means Stop.
    /// </summary>
    public enum eForceApplicationStatus
    {
        Stop,
        Start,
        Load,

        // Members the callers use under these names.
        Application = Start,
        Bootstrap = Stop
    }
}
