/*
 * Gives SkinReferenceFactory a factory for the "lon" scheme, which builds a LONRefUri from the
 * whole reference string.
 */
namespace JALBERIO.Skin.RefUri
{
    #region Using Directives

    using JALBERIO.Skin.RefUri.Properties;

    #endregion

    internal class LonRefFactory : IRefFactory
    {
        #region IRefFactory Members

        public RefUri CreateReference(string reference)
        {
            return new LONRefUri(reference);
        }

        public string[] HandledProtocols
        {
            get { return handledProtocols; }
        }

        #endregion

        /// <summary>
        /// HandledProtocols returns this array as is.
        /// </summary>
        private static readonly string[] handledProtocols = new string[] { "lon" };
    }

}
