/*
 * Registers the "apd" scheme and builds an APDRefUri, whose constructor parses the query and
 * throws UriFormatException on bad input.
 */
namespace JALBERIO.Skin.RefUri
{
    #region Using Directives

    using JALBERIO.Skin.RefUri.Properties;

    #endregion

    internal class APDRefFactory : IRefFactory
    {
        /// <summary>
        /// HandledProtocols returns this array as is.
        /// </summary>
        private static readonly string[] handledProtocols = new string[] { "apd" };

        #region IRefFactory Members

        public RefUri CreateReference(string reference)
        {
            return new APDRefUri(reference);
        }

        public string[] HandledProtocols
        {
            get { return handledProtocols; }
        }

        #endregion
    }

}
