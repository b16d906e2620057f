/*
 * Lists three proxy modes, with Transparent as the default zero value.
 */
namespace JALBERIO.Skin.Core
{
	public enum ProxyMode
	{
		Transparent,
		Cache,
		TransparentSingleRead,
	}
}
