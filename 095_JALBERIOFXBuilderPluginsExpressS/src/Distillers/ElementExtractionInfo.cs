/*
 * Records the outcome of extracting one element: its key and display name, free-text messages, and
 * errors tagged with a reason and a key so they can later be withdrawn selectively. Extractors add
 * messages and errors as they work, and DistillingMessages checks HasErrors across many of these
 * records.
 */
using System.Collections.Generic;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Distillers
{
    public class ElementExtractionInfo
    {
        /// <summary>
        /// Reason and key are kept beside the text so RemoveErrors can match on them; only the text
        /// is exposed through Errors.
        /// </summary>
        private class ErrorInfo
        {
            public eErrorReason Reason;
            public string Key;
            public string Message;

            public ErrorInfo( eErrorReason reason, string sKey, string sMgs )
            {
                Reason = reason;
                Key = sKey;
                Message = sMgs;
            }
        }

        #region Private Variables
        string                  m_ElementName;
        string                  m_ElementKey;
        List<string>            m_Messages;
        List<ErrorInfo>         m_Errors;

        #endregion

        #region Constructors
        public ElementExtractionInfo(object oElement)
        {
            // An IAppObject supplies the key and user name; otherwise an INetworkItem supplies the
            // key and name. Any other object, including null, leaves both fields null.
            IAppObject oAppElement = oElement as IAppObject;
            if (oAppElement != null)
            {
                m_ElementKey = oAppElement.Key;
                m_ElementName = oAppElement.UserName;
            }
            else
            {
                if (oElement is INetworkItem)
                {
                    INetworkItem item = (INetworkItem)oElement;
                    m_ElementKey = item.Key;
                    m_ElementName = item.Name;
                }
            }

            m_Messages = new List<string>();
            m_Errors = new List<ErrorInfo>();
        }
        #endregion

        #region Public Properties
        public string ElementName
        {
            get { return m_ElementName; }
        }

        public string ElementKey
        {
            get { return m_ElementKey; }
        }

        /// <summary>
        /// Returns the live list, so callers add messages to it directly, as ContinuationRemover
        /// does.
        /// </summary>
        public List<string> Messages
        {
            get { return m_Messages; }
        }

        public IEnumerable<string> Errors
        {
            get
            {
                // A new list is built on each read, so changing it does not affect the stored
                // errors.
                List<string> errors = new List<string>();
                foreach (ErrorInfo info in m_Errors)
                {
                    errors.Add(info.Message);
                }
                return errors;
            }
        }

        public bool HasErrors
        {
            get
            {
                return m_Errors.Count > 0;
            }
        }
        #endregion

        #region Public Members
        public void AddError( eErrorReason reason, string elementKey, string msg )
        {
            m_Errors.Add(new ErrorInfo(reason, elementKey, msg));
        }

        public void RemoveErrors( eErrorReason reason, string elementKey )
        {
            // Removes every error whose reason and key both match. After two errors with reason R
            // and key "a" and one with key "b", RemoveErrors(R, "a") leaves only the "b" error.
            m_Errors.RemoveAll(ei=>ei.Reason==reason && ei.Key== elementKey);
        }
        #endregion
    }
}
