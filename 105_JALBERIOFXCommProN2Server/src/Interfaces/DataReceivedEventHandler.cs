namespace JALBERIO.FXCommProN2.Server.Interfaces
{
	/// <summary>
	/// Summary description for DataReceivedEventHandler.
	/// </summary>
	public delegate void DataReceivedEventHandler(object sender);
}
