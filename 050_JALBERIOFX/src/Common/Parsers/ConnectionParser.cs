/*
 * Abstract base for parsers that read connections from XML. Subclasses attach targets to a source,
 * attach a source to a target, and parse a macro's inner connections, using the type builder and
 * application parts that the constructor stores for them.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using System.Xml;
using JALBERIO.Common.Application;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common.Parsers
{
    public abstract class ConnectionParser
    {
        protected TypeBuilder m_TypeBuilder = null;
        protected ApplicationParts m_appParts;

        public abstract void AddTargets(ISource srcItem, XmlNode itemNode, IContainerElement oContianer);
        public abstract void AddSource(ITarget trgItem, XmlNode itemNode, IContainerElement oContianer);
        /// <summary>
        /// Clears connections ro/wr
        /// Parses inner macro connections
        /// </summary>
        public abstract void ParseInnerConnections(IContainerElement oContainer, XmlElement oMacroEl);

        public ConnectionParser(TypeBuilder oTypeBuilder, ApplicationParts parts)
        {
            this.m_TypeBuilder = oTypeBuilder;
            m_appParts = parts;
        }
    }
}
