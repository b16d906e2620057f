namespace JALBERIO.CommPro.VMA.Interfaces
{
    /// <summary>
    /// A device the wizard could not read or start, with the key of the message to show.
    /// </summary>
    public class ErrorMessage
    {
        public string address;
        public string mess;
    }
}
