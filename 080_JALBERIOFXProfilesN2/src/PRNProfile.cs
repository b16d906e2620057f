/*
 * Pairs a parsed header with the region list read from a report; the list passed in is held, not
 * copied, so AddRegion appends to the caller's list and a null list makes it throw.
 */
namespace JALBERIO.FX.Profiles.N2
{
    using System.Collections.Generic;
    using JALBERIO.Common.Network.N2;

    internal class PRNProfile : IPRNProfile
    {
        protected IPRNHeader _header;

        protected List<IPRNRegion> _regions;

        public PRNProfile(IPRNHeader Header, List<IPRNRegion> Regions)
        {
            _header = Header;

            _regions = Regions;
        }

        public IPRNHeader Header
        {
            get { return _header; }
        }

        public List<IPRNRegion> Regions
        {
            get { return _regions; }
        }

        public void AddRegion(IPRNRegion region)
        {
            _regions.Add(region);
        }
    }
}
