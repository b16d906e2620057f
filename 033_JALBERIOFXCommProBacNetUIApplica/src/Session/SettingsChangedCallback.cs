namespace JALBERIO.FXCommProBacNet.UI.Application.Session
{
	/// <summary>
	/// Settings changed callback on plugin.
	/// </summary>
	/// <param name="sea">Settings event arguments.</param>
	public delegate void SettingsChangedCallback(SettingsEventArgs sea);
}
