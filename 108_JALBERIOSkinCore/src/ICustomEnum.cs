/*
 * Contract for an enum-like value: an integer value, raw bytes, and named entries.
 */
using System.Collections.Specialized;


namespace JALBERIO.Skin.Core
{
	public interface ICustomEnum
	{
		int Value
		{
			get;
			set;
		}

		byte[] Stream
		{
			get;
			set;
		}

		NameValueCollection Enums
		{
			get;
		}
	}
}
