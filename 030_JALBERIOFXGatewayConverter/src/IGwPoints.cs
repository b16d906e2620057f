using System;
using System.Collections.Generic;
using System.Collections;

namespace JALBERIO.FX.GatewayConverter
{
	#region Enumerations
		/// <summary>
		/// Output takes the value 1.
		/// </summary>
		internal enum Directions
		{
			Input = 0,
			Output
		}
		
		/// <summary>
		/// Output is 1 and Attribute is 2.
		/// </summary>
		internal enum BindTypes
		{
			Input = 0,
			Output,
			Attribute
		}
	#endregion

	/// <summary>
	/// A collection interface of IGwPoint(s)
	/// </summary>
	internal interface IGwPoints : IEnumerable<IGwPoint>
	{
        /// <summary>
        /// Builds the point collection
        /// </summary>
        /// <param name="oXmlNode">Point structure</param>
        /// <returns>False if "HiddenBindObjects" are found.</returns>
        bool Build(System.Xml.XmlNode oXmlNode);

		/// <summary>
		/// This returns the point whose key matches strKey.
		/// </summary>
		IGwPoint GetItem(string strKey);

		/// <summary>
		/// Determines whether sepecified object is equal to IGwPoints
		/// </summary>
		/// <param name="oGwPoints">IGwPoints to compare</param>
		/// <returns>True if equal and false if not</returns>
		bool Equals(IGwPoints oGwPoints);

		/// <summary>
		/// Merges the points collection
		/// </summary>
		/// <param name="oGwPoints"> A collection of points to merge</param>
		void Merge(IGwPoints oGwPoints);

		/// <summary>
		/// Gets the count of points in collection
		/// </summary>
		int Count { get; }

        /// <summary>
        /// Find the the first attribute with the provided key
        /// </summary>
        /// <param name="strKey">Key to search for</param>
        /// <returns>The matching attribute or NULL</returns>
        IGwAttribute FindFirstMatchingAttribute(string strKey);
	}
}
