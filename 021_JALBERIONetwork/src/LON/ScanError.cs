/*
 * Error callback used during a scan; the handler can set cancel by ref to pass a value back to the
 * caller.
 */
namespace JALBERIO.Network.LON
{
    public delegate void ScanError(object sender, string neuronID, string programID, string message, ref bool cancel);
}
