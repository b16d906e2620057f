/*
 * Represents the master end of a continuation, holding the source it starts from, its drawing
 * location and the graphic path back to that source. The constructor does not take the owning
 * continuation; it is attached afterwards through SetParent. Key is built from that parent's Id,
 * so SetParent has to run before Key is read.
 */
using System;


using JALBERIO.Utilities.Drawing;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Common.Drawing
{
    /// <summary>
    /// Implements a Master continuation object
    /// </summary>
    [Serializable]
    internal class ContinuationMaster : IContinuationMaster
    {
        /// <summary>
        /// Leaves the parent null, so Parent returns null and reading Key throws
        /// NullReferenceException until SetParent has been called.
        /// </summary>
        internal ContinuationMaster()
        {

        }
        #region Variables

        private ISource m_source;

        private GraphicPoint m_Location;

        private IGraphicPath m_path;

        private IContinuation m_parent;

        #endregion

        #region internal Functions

        /// <summary>
        /// Attaches the owning continuation; calling it again replaces the parent and therefore
        /// changes Key.
        /// </summary>
        internal void SetParent(IContinuation parent)
        {
            m_parent = parent;
        }

        #endregion

        #region Properties

        public IContinuation Parent
        {
            get { return m_parent; }
        }

        public string Key
        {
            // The master suffix is fixed, unlike the numbered "\S" suffixes of slaves. For
            // example, a parent Id of "C7" gives the key "C7\M".
            get { return m_parent.Id + "\\M"; }
        }

        public GraphicPoint Location
        {
            get { return m_Location; }
            set { m_Location = value; }
        }

        /// <summary>
        /// Stores the caller's path object itself, so later edits to that path show through here.
        /// </summary>
        public IGraphicPath PathToSource
        {
            get { return m_path; }
            set { m_path = value; }
        }

        public JALBERIO.Common.Items.ISource Source
        {
            get { return m_source; }
            set { m_source = value; }
        }

        public JALBERIO.Common.Types.ITypeInfoList GetCalculatedCompatibilityList()
        {
            throw new NotImplementedException("Property not implemented");
        }

        [Obsolete("Do Not use this method", true)]
        public ITypeInfoList CompatibleList
        {
            get { throw new NotImplementedException("Property not implemented");  }
            set { throw new NotImplementedException("Property not implemented"); }
        }

        [Obsolete("Do Not use this method", true)]
        public JALBERIO.Common.Items.IApplicationItem ApplicationProfileTerminalItem
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        [Obsolete("Do Not use this method", true)]
        public bool ExternalConnected
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        [Obsolete("Do Not use this method", true)]
        public bool InternalConnected
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        public bool IsContinuation
        {
            get { return true; }
        }

        public JALBERIO.Common.Types.IType ConnectedType
        {
            get { throw new NotImplementedException("Property not implemented"); }
        }

        #endregion
    }
}
