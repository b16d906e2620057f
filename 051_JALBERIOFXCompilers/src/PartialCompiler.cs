using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Xml;
using JALBERIO.FX.Compilers.Displays;
using JALBERIO.FX.Compilers.BACnet;

namespace JALBERIO.FX.Compilers
{
    /// <summary>
    /// Partial Data Bases Complier
    /// </summary>
    public class PartialCompiler : Compiler
    {
        private XmlNode m_exportNode;
        /// <summary>
        /// Four characters appended to the header value; ForceCustomerID replaces it.
        /// </summary>
        private string m_CustomerID = "0000";
		
        /// <summary>
        /// Inicialization constructor
        /// </summary>
		/// <param name="application">Current application</param>
        public PartialCompiler(IApplication application)
            : base(application)
        {
        }
        /// <summary>
        ///Creates the file and adds the header
        /// </summary>
        public override void Compile()
        {
            // The document is local and the node is never appended to it, so only m_exportNode
            // keeps the result.
            XmlDocument doc = new XmlDocument();            
            //Create Node Export
            m_exportNode = doc.CreateElement("Export");

            // Header CDB
            XmlElement nodeCdbHeader = XmlUtility.AddNode(doc, m_exportNode, "Header", "000000000000" + m_CustomerID);
            nodeCdbHeader.SetAttribute("Position", "1");
            nodeCdbHeader.SetAttribute("Description", "Header of Application");            
        }
        /// <summary>
        /// Creates the translator for PCE or Native Compiler
        /// </summary>
        /// <param name="forcedFormat"></param>
        protected override void CreateTranslator(eCDBApplicationFormat forcedFormat)
        {
            //No Translator Needed
        }
        /// <summary>
        /// Return the result file
        /// </summary>
        public override XmlNode GetResult(eFileFormat resultType)
        {
            // Null until Compile has run; resultType is not used.
            return m_exportNode;
        }

        public override void ForceCustomerID(string customerId)
        {
            // Takes effect only on a later Compile call, since the header is built there.
            m_CustomerID = customerId;
        }
    }
}
