/*
 * Each member's name is passed to HashAlgorithm.Create as the algorithm name.
 */
namespace JALBERIO.Utilities.Hashing
{
    public enum eHashModes
    {
        SHA256
    }
}
