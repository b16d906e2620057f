/*
 * Wraps a set of extraction results in a read-only list and reports whether any of them holds an
 * error.
 */
using System.Collections.Generic;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class DistillingMessages
    {
        #region Private Variables
        private Utilities.Collections.Generics.ReadOnlyList<ElementExtractionInfo> m_infos;
        #endregion

        #region Constructors
        public DistillingMessages( IEnumerable<ElementExtractionInfo> oInfoMessages )
        {
            // The sequence is wrapped once here, and Messages returns this same list on every
            // read.
            m_infos = new Utilities.Collections.Generics.ReadOnlyList<ElementExtractionInfo>(oInfoMessages);
        }
        #endregion

        #region Public Properties
        public bool ContainsErrors
        {
            get
            {
                // Scans in order and stops at the first info with errors; an empty list yields
                // false.
                bool errors = false;
                foreach (ElementExtractionInfo oInfo in m_infos)
                {
                    if (oInfo.HasErrors == true)
                    {
                        errors = true;
                        break;
                    }
                }
                return errors;
            }
        }

        public Utilities.Collections.Generics.IReadOnlyList<ElementExtractionInfo> Messages
        {
            get { return m_infos; }
        }
        #endregion
    }
}
