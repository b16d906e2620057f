/*
 * Pairs a numeric id with a description, and ordering compares ids only, so sorting capabilities
 * puts them in id order.
 */
using System;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.Languages
{
	[Serializable()]
	public class Capability : ICapability, IComparable
	{
		private int    _id;
		private string _description;
		
		public Capability(int id, string description)
		{
			_id          = id;
			_description = description;
		}
		
		public string Description {get{return _description;}}
		public int    Id {get{return _id;}}
		
		public override string ToString()
		{
			return _id + " : " + _description;
		}
		
		public int CompareTo(Object obj)
		{
			// The cast throws if obj is not a Capability.
			Capability cap = (Capability)obj;
			return _id.CompareTo(cap._id);
		}
	}
}
