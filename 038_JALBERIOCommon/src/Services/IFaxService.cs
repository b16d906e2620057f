namespace JALBERIO.Common.Services
{
    /// <summary>
    /// Fax service settings.
    /// </summary>
    public interface IFaxService : IComunicationService
    {
    }
}
