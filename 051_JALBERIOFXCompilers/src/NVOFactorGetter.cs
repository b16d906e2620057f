using System.Xml.XPath;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common;

namespace JALBERIO.FX.Compilers
{
    /// <summary>
    /// Instancia y gestiona los factores de NVOs del N2
    /// </summary>
    class NVOFactorGetter
    {
        /// <summary>
        /// Process-wide singleton. The tables are loaded once at first access and reused until
        /// FreeInstance.
        /// </summary>
        private static NVOFactorGetter _theInstance = null;

        private IXPathNavigable m_MCTable;
        private IXPathNavigable m_OEMTable;
        
        private NVOFactorGetter()
        {
            pInitialize();
        }
        
        public static NVOFactorGetter GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new NVOFactorGetter();
            }
            return _theInstance;
        }

        /// <summary>
        /// oDBConns is not used. The tables always come from DBConnections.GetInstance().
        /// </summary>
        public static NVOFactorGetter CreateInstance(DBConnections oDBConns)
        {
            if (_theInstance == null)
            {
                _theInstance = new NVOFactorGetter();
            }
            return _theInstance;
        }

        /// <summary>
        /// Clearing the instance makes the next call reload both table files.
        /// </summary>
        public static void FreeInstance()
        {
            _theInstance = null;
        }
 
        /// <summary>
        /// Recupera el multiplicador de unidades asociado a las NVO para el N2
        /// </summary>
        public byte GetN2Factor(bool isDistributed, string nvoID)
        {
            // 255 is returned when the table has no N2 factor for this NVO.
            byte n2Factor = 0xFF; //255 -> no existe conversor
            IXPathNavigable fileTable = isDistributed ? m_MCTable : m_OEMTable;
            XPathNavigator xNav = fileTable.CreateNavigator();
            // nvoID becomes part of the XPath, so it has to be a valid element name. A non-numeric
            // node or a value above 255 throws in byte.Parse.
            XPathNavigator nav = xNav.SelectSingleNode("NVOTable/" + nvoID + "/N2_Conv_Factor");
            if (nav != null)
            {
                n2Factor = byte.Parse(nav.InnerXml);
            }
            return n2Factor;
        }

        /// <summary>
        /// Recupera el multiplicador de unidades asociado a la propiedad de un objeto en concreto
        /// del N2
        /// </summary>
        public byte GetFactor(bool isDistributed, string nvoID, string objID)
        {
            // A missing property gives 0, unlike GetN2Factor, which gives 255.
            byte factor = 0;
            IXPathNavigable fileTable = isDistributed ? m_MCTable : m_OEMTable;
            XPathNavigator xNav = fileTable.CreateNavigator();
            XPathNavigator nav = xNav.SelectSingleNode("NVOTable/" + nvoID + "/" + objID);
            if (nav != null)
            {
                factor = byte.Parse(nav.InnerXml);
            }
            return factor;
        }


        /// <summary>
        /// Loads the factor tables from the configured files.
        /// </summary>
        private void pInitialize()
        {
            // Both files are parsed when the instance is created, and a missing file makes the
            // constructor throw.
            m_MCTable = new XPathDocument(DBConnections.GetInstance().MCTableFile);
            m_OEMTable = new XPathDocument(DBConnections.GetInstance().OemTableFile);
        }
    }
}
