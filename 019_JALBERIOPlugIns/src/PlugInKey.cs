namespace JALBERIO.PlugIns
{
	#region classi di utilita
	public class PlugInKey
	{
		public string key;
		public KeyType keyType;
	}
	public class PlugInQuery
		//voglio un plugin con tutte queste chiavi (anded with logic) e con qualste keys (ored)
	{
		/// <summary>
		/// A matching plug-in must have all andedKey entries and at least one oredKey entry.
		/// </summary>
		public PlugInKey[] andedKey;
		public PlugInKey[] oredKey;
	}

    #endregion

}
