/*
 * Contract for an identified value with an expiry interval and a GetValue accessor.
 */
namespace JALBERIO.Skin.Core
{
	public interface IExpiringItem
	{
		object GetValue();
		
		int ExpireInterval
		{
			get;
			set;
		}

		string Id
		{
			get;
		}

		object Value
		{
			get;
			set;
		}
	}
}
