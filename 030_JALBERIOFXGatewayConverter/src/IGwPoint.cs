namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// An interface representing a point in a GatewayObject
	/// </summary>
	internal interface IGwPoint
	{
		#region Properties

		/// <summary>
		/// The key of the point
		/// </summary>
		string Key { get; }

		/// <summary>
		/// The short name of the point
		/// </summary>
		string ShortName { get; }

		/// <summary>
		/// Gets the description of the point.
		/// </summary>
		string Description { get; }

		/// <summary>
		/// Gets the type id of the point.
		/// </summary>
		string TypeID { get; }

		/// <summary>
		/// Gets the identity of the point
		/// </summary>
		string ID  { get; }

		/// <summary>
		/// Gets the collection of attributes for this field device
		/// </summary>
		IGwAttributes Attributes  { get; }

		/// <summary>
		/// Gets the Gateway device to which the point belongs
		/// </summary>
		GwDevice Device { get; }

        /// <summary>
        /// Gets whether the point is enabled or not
        /// </summary>
        bool Enabled { get; }

		#endregion
	};
}
