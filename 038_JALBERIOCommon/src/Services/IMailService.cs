/*
 * A communication service that adds parameters for the delivery-failure address, ISP access and
 * connection type.
 */
namespace JALBERIO.Common.Services
{
    public interface IMailService : IComunicationService
    {
        IParameter DeliveryFailureAddress { get; }
        IParameter ISPAccesParameter { get; }

        IParameter ConnectionType { get; }
    }
}
