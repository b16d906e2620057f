/*
 * A communication service that adds the SMS service-center parameter to the shared retry settings.
 */
namespace JALBERIO.Common.Services
{
    public interface ISMSService : IComunicationService
    {
        IParameter ServiceCenter { get; }
    }
}
