namespace JALBERIO.FX.UI.LON
{
	/// <summary>
	/// Columns of the backward compatibility grid.
	/// </summary>
	public enum EnumBackwardCompColType
	{
		/// <summary>
		/// Values are cell indexes in DataGridViewRowCompatibilityMode, which has no functional
		/// block columns.
		/// </summary>
		Name = 0,
		Type = 1,
		Unit = 2,
		PermanentStorage = 3,
		OnTheNetwork = 4,
		LONName = 5,
		SendOnDelta = 6,
		ReceiveHeartBeat = 7,
		LONIndex = 8,
		SelfDoc = 9
	}
}
