/*
 * A LON network item extended with CP fields: header, select and flag strings, scope, resource
 * index and int Min and Max.
 */
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Network.LON
{
    public interface ILONNetworkCP : ILONNetworkItem
    {
        string Header
        {get; set;}
        string Select
        {get; set;}
        eLONScopeCP Scope
        {get; set;}
        string Flag
        {get; set;}
        int ResourceIndex
        {get; set;}
        int Min
        {get; set;}
        int Max
        {get; set;}
    }
}
