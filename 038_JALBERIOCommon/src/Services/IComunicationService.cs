/*
 * A service with retry count, retry interval and location parameters that the mail and SMS
 * services share.
 */
namespace JALBERIO.Common.Services
{
    public interface IComunicationService : IService
    {
        IParameter NumberOfRetries { get; }
        IParameter RetryInterval { get; }
        IParameter Location { get; }
    }
}
