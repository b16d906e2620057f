/*
 * Wraps a lon reference in a System.Uri without reading its query.
 */
#region Using Statements
#endregion


namespace JALBERIO.Skin.RefUri
{
    public class LONRefUri : RefUri
    {
		public LONRefUri(string uri):base(uri)
		{
		}

    }

}
