using JALBERIO.Common.Items;

namespace JALBERIO.Common.Network.N2
{
    /// <summary>
    /// One point as it is read from a PRN file.
    /// </summary>
    public interface IPRNPoint
    {
        string LongName 
        { get; }
        
        string ShortName 
        { get; }
        
        ushort ObjectNumber 
        { get; set; }
        
        eDirection Direction 
        { get; }

        // No parseamos ni guardamos esta propiedad. Solo dejada para mantener el formato del archivo original
        string UoMLabel 
        { get; }
    }
}
