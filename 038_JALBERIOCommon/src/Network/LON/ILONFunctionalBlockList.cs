using System.Collections.Generic;


namespace JALBERIO.Common.Network.LON
{
    // Created to have a list of LON Functional Block and to be able to obtain directly
    // from the list a Functional block object without to iterate over the list
    public interface ILONFunctionalBlockList : IList<ILONFunctionalBlock>
    {
        /// <summary>
        /// Lookups are by key or by name; the primary and system blocks are the ones keyed in
        /// eFunctionalBlockID.
        /// </summary>
        ILONFunctionalBlock GetFromKey (long nKey);
        ILONFunctionalBlock GetFromName (string strName);
        ILONFunctionalBlock GetPrimaryFunctionalBlock ();
        ILONFunctionalBlock GetSystemFunctionalBlock ();
        /// <summary>
        /// Returns the position of a block within the list.
        /// </summary>
        int GetFunctionalBlockIndex (long nKey);
    }
}
