using System.Collections.Generic;
using System.Collections;

namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// An interface representing a collection of IGwAttribute
	/// </summary>
	internal interface IGwAttributes : IEnumerable<IGwAttribute>
	{
		#region Operations

		/// <summary>
		/// Builds the attributes collection
		/// </summary>
		/// <param name="oXmlNodeDevice">Point structure</param>
		void Build(System.Xml.XmlNode oXmlNodeDevice);
		/// <summary>
		/// This returns the attribute whose key matches strKey.
		/// </summary>
		IGwAttribute GetItem(string strKey);

		/// <summary>
		/// Determines whether sepecified object is equal to IGwAttributes
		/// </summary>
		/// <param name="oGwAttributes">IGwAttributes to compare</param>
		/// <returns>True if equal and false if not</returns>
		bool Equals(IGwAttributes oGwAttributes);

		/// <summary>
		/// Merges Attributes collection with another Attributes collection
		/// </summary>
		/// <param name="oGwAttributes">A collection of attributes to merge with the current collection</param>
		void Merge(IGwAttributes oGwAttributes);

		#endregion

		#region Properties

		/// <summary>
		/// Gets the number of attributes in a GwAttributes
		/// </summary>
		int Count { get; }

		#endregion
	};
}
