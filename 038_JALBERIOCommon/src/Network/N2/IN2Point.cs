/*
 * An N2 point with names, object number and region; PRNNumber is read-only while ObjectNumber is
 * settable.
 */
namespace JALBERIO.Common.Network.N2
{
    public interface IN2Point : IPoint
    {
		string LongName
        { get; set;}
        string ShortName
        { get; set;} // PRN dos Interface point format
        ushort ObjectNumber
        { get; set;}
        ushort PRNNumber
        { get;}
        IN2Region Region
        { get; set;}
    }
}
