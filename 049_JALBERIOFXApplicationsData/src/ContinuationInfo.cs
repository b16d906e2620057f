using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;
using System.Xml.XPath;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Holds a container handle together with the iterator over its continuations.
    /// </summary>
    public class ContinuationInfo
    {
        /// <summary>
        /// Pairs a container with its continuation iterator; both are stored as given.
        /// </summary>
        private IHandle<IContainerElement> m_oHandleContainer;
        private XPathNodeIterator m_oIteratorContinuation;


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="oHandleContainer">handle to the container</param>
        /// <param name="oIteratorContinuation">iterator over the continuations</param>
        internal ContinuationInfo(IHandle<IContainerElement> oHandleContainer, XPathNodeIterator oIteratorContinuation)
        {
            m_oHandleContainer = oHandleContainer;
            m_oIteratorContinuation = oIteratorContinuation;
        }


        public IHandle<IContainerElement> HandleContainer
        {
            get { return m_oHandleContainer; }
        }


        public XPathNodeIterator IteratorContinuation
        {
            get { return m_oIteratorContinuation; }
        }
    }
}
