namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// An interface representing FDS attribute in a GatewayObject
	/// </summary>
	internal interface IGwAttribute
	{
		#region Properties

		/// <summary>
		/// The key of the attribute
		/// </summary>
		string Key { get; }

		/// <summary>
		/// The short name of the attribute
		/// </summary>
		string ShortName { get; }

		/// <summary>
		/// Gets/sets the attribute enabled status
		/// </summary>
		bool Enabled { get; set;}

		/// <summary>
		/// True if the attribute is bound as input; otherwise, false.
		/// </summary>
		bool BindAsInput { get; set;}

		/// <summary>
		/// True if the attribute is bound as output; otherwise, false.
		/// </summary>
		bool BindAsOutput { get; set;}

		/// <summary>
		/// True if the attribute is bound as attribute; otherwise, false.
		/// </summary>
		bool BindAsAttribute { get; set;}

		/// <summary>
		/// Gets the type of bound item.
		/// </summary>
		int ItemType { get;}

		/// <summary>
		/// Gets the attribute number.
		/// </summary>
		string AttributeNumber { get; }

		/// <summary>
		/// Gets the mode of bound attribute value
		/// </summary>
		int Mode { get;}

		#endregion //Properties

		#region operations

		/// <summary>
		/// Determines whether specified object is equal to IGwAttributes
		/// </summary>
		/// <param name="oGwAttribute">IGwAttributes to compare</param>
		/// <returns>True if equal and false if not</returns>
		bool Equals(IGwAttribute oGwAttribute);

		/// <summary>
		/// Returns true if the attribute is configured either as input, output or attribute; otherwise, false.
		/// </summary>
		/// <returns>True if bound and false if not</returns>
		bool IsBound { get;}

		/// <summary>
		/// Returns the GwPoint associated with the attribute.
		/// </summary>
		IGwPoint GwPoint { get;}

		/// <summary>
		/// Gets the attribute value
		/// </summary>
		string Value { get;}

		/// <summary>
		/// Gets if the attribute has an attribute value
		/// </summary>
		bool HasValue { get;}

		#endregion
	};
}
