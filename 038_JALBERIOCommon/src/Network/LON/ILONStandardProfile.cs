/*
 * A LON standard profile entry: ID, ShortDex and XmlFile strings.
 */
namespace JALBERIO.Common.Network.LON
{
    public interface ILONStandardProfile
    {
        string ID
        {get; set;}
        string ShortDex
        {get; set;}
        string XmlFile
        {get; set;}
    }

}
