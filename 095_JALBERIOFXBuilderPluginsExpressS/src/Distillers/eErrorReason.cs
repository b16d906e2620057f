/*
 * Defines error reasons; the only value defined is MandatoryUnconnected.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public enum eErrorReason
    {
        MandatoryUnconnected
    }
}
