/*
 * A service that adds parameters for authentication couples and the IP address.
 */
namespace JALBERIO.Common.Services
{
   public interface IWebService: IService
    {
       IParameter AutenticationCouples { get; }
       IParameter IPAddress { get; }
    }
}
