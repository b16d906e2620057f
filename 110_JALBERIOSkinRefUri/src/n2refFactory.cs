/*
 * Registers the "n2" scheme with SkinReferenceFactory and builds an N2RefUri, whose constructor
 * parses the query and throws UriFormatException on bad input.
 */
namespace JALBERIO.Skin.RefUri
{
    #region Using Directives


    #endregion

    #region Using Statements
    using JALBERIO.Skin.RefUri.Properties;
    #endregion


    internal class N2RefFactory : IRefFactory
    {
        /// <summary>
        /// HandledProtocols returns this array as is.
        /// </summary>
        private static readonly string[] handledProtocols = new string[] { "n2" };

        #region IRefFactory Members

        public RefUri CreateReference(string reference)
        {
            return new N2RefUri(reference);
        }

        public string[] HandledProtocols
        {
            get { return handledProtocols; }
        }

        #endregion
    }

}
