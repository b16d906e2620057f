/*
 * Sends a reference string to the factory registered for its URI scheme. CreateReference parses
 * the string once to read the scheme, and the matching factory then parses it again into its own
 * RefUri type. The static Parse uses a shared instance built with the n2, lon and apd factories.
 */
#region Using Statements
using System;
#endregion

namespace JALBERIO.Skin.RefUri
{
    public class SkinReferenceFactory : IRefFactory
    {

        private static SkinReferenceFactory theOne = new SkinReferenceFactory();

        private readonly IRefFactory[] Factories;


        public SkinReferenceFactory()
        {
            Factories = new IRefFactory[] {                
                new N2RefFactory(),
                new LonRefFactory(),
                new APDRefFactory() };
        }

        /// <summary>
        /// Keeps the caller's array itself; its order decides which factory wins when two of them
        /// handle the same scheme.
        /// </summary>
        public SkinReferenceFactory(IRefFactory[] factories)
        {
            this.Factories = factories;
        }

        public RefUri CreateReference(string reference)
        {

            // A string that cannot be parsed throws UriFormatException here, before any factory is
            // asked.
            Uri uri = new Uri(reference);
            string protocol = uri.Scheme.ToLower();

            foreach (IRefFactory factory in Factories)
            {
                foreach (string handle in factory.HandledProtocols)
                {
                    // The first match in factory order wins; if nothing matches, the method
                    // returns null rather than throwing.
                    if (handle.ToLower().Equals(protocol))
                        return factory.CreateReference(reference);
                }
            }
            return null;
        }



        public string[] HandledProtocols
        {
            get
            {
                System.Collections.ArrayList handledProtocols = new System.Collections.ArrayList();
                foreach (IRefFactory factory in Factories)
                {
                    foreach (string handle in factory.HandledProtocols)
                    {
                        handledProtocols.Add(handle);
                    }
                }
                // Lists the protocols in factory order and keeps duplicates.
                return (string[])handledProtocols.ToArray(typeof(string));
            }
        }


        public static RefUri Parse(string reference)
        {
            return theOne.CreateReference(reference);
        }

    }
}
