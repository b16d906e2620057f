namespace JALBERIO.FX.UI.LON.Control
{
    /// <summary>
    /// Every member has an explicit number, so reordering members leaves their numeric values
    /// unchanged.
    /// </summary>
    public enum eColumnType
    {
        Name=0,
        Type=1,
        Unit=2,
        PermanentStorage=3,
        OnTheNetwork=4,
        LONName=5,
        SendOnDelta=6,
        ReceiveHeartBeat=7,
        LONIndex=8,
        FunctionalBlock=9,
        OptionalColumn1=10, //We determined that there may be a need to add additional columns based on differences between controllers, hence we added place-holder optional columns
        OptionalColumn2=11,
        OptionalColumn3=12 
    }
}
