namespace JALBERIO.Skin.Core
{
	/// <summary>
	/// Selects how values are read: passed straight through, cached, or read once.
	/// </summary>
	public enum ProxyMode
	{
		Transparent,
		Cache,
		TransparentSingleRead,

		// Name EditableUnit uses for NoCache properties: read through the expiring cache.
		NoCache = TransparentSingleRead,
	}
}
