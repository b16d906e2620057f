/*
 * Checks a LON profile, exposing overall validity, per-limit checks and an error code and message.
 */
namespace JALBERIO.Common.Network.LON
{
    public interface ILONProfileValidator
    {
        string GetErrorMessage ();
        int GetErrorCode ();
        bool IsValid ();
        bool IsValidMaxNumCP { get; }
        bool IsValidMaxCPFileSize { get; }
        bool IsValidMaxCPStorage {get;}
        bool CanAddCovNVO();
    }
}
