/*
 * Key kinds; PlugInManagerType is the only member.
 */
namespace JALBERIO.PlugIns
{
    public enum KeyType { PlugInManagerType };
}
