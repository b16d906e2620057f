namespace JALBERIO.Common.UoM
{
    /// <summary>
    /// Values are explicit: SI is 0, US is 1, UK is 2.
    /// </summary>
    public enum eMeasureSystem
	{
		SI = 0,
		US = 1,
		UK =2,

		// Members the callers use under these names.
		Default = 4,
		eMeasureSystem_P = 5,
	}
}
