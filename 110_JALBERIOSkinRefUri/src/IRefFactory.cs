#region Using Directives

using JALBERIO.Skin.RefUri.Properties;

#endregion

namespace JALBERIO.Skin.RefUri
{
    /// <summary>
    /// This interface defines a factory that creates
    /// RefUri instances for the protocols it handles
    /// </summary> 
    public interface IRefFactory
    {
        /// <summary>
        /// factory method to be implemented by concrete factories.
        /// </summary>
        /// <param name="reference">the string that must be parsed</param>
        /// <returns>the concrete RefUri instance</returns>
        RefUri CreateReference(string reference);

        /// <summary>
        /// A property defining which URIScheme is supported by this provider interface
        /// </summary>
        string[] HandledProtocols { get; }

    }
}
