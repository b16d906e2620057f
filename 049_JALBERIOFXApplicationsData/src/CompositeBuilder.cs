/*
 * A container builder that maps interface names to the builders that implement them, so a parser
 * can ask the container for any builder by interface. Registrations are keyed by the interface's
 * namespace plus name and passed up the parent chain, so the root container can resolve every
 * builder registered below it. Lookups check this container first, then the parent, and return
 * null if nothing matches.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Application.Data;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data
{
	public class CompositeBuilder : ICompositeBuilder
	{
		private ICompositeBuilder m_oParentBuilder = null;
        /// <summary>
        /// Keys are "Namespace.Name" strings; Dictionary.Add throws on a duplicate, so each
        /// interface can be registered only once per container.
        /// </summary>
        private Dictionary<string, IUnknownBuilder> m_oDictBuilders = new Dictionary<string, IUnknownBuilder>();

		public CompositeBuilder()
		{
		}

		public CompositeBuilder(ICompositeBuilder oCompositeBuilder)
		{
			m_oParentBuilder = oCompositeBuilder;
		}

		#region ICompositeBuilder Members

		void ICompositeBuilder.RegisterInterface(Type oType, IUnknownBuilder oBuilder)
		{
            string strType = oType.Namespace + "." + oType.Name;
            // The string overload builds the same key, so registering by type and by string name
            // both land in one entry.
            m_oDictBuilders.Add(strType, oBuilder);
			if (m_oParentBuilder != null)
			{
				m_oParentBuilder.RegisterInterface(oType, oBuilder);
			}
		}

        void ICompositeBuilder.RegisterInterface(string strType, IUnknownBuilder oBuilder)
        {
            m_oDictBuilders.Add(strType, oBuilder);
            if (m_oParentBuilder != null)
            {
                m_oParentBuilder.RegisterInterface(strType,oBuilder);
            }
        }

		#endregion

		#region IUnknownBuilder Members

		T IUnknownBuilder.QueryInterface<T>()
		{
            IUnknownBuilder oBuilder = null;
            Type oType = typeof(T);
            string strType = oType.Namespace + "." + oType.Name;
            m_oDictBuilders.TryGetValue(strType,out oBuilder);

            // Looks upward only; a parent never looks into its children, which is why
            // registrations are passed up.
            if ((oBuilder == null) && (m_oParentBuilder != null))
            {
                oBuilder = (IUnknownBuilder)m_oParentBuilder.QueryInterface<T>();
            }
            
            return oBuilder as T;
		}

		/// <summary>
		/// Asserts that no parent is set yet, then copies every existing registration into the new
		/// parent so it can resolve them.
		/// </summary>
		void IUnknownBuilder.SetContainer(ICompositeBuilder oCompositeBuilder)
		{
			Check.Assert(m_oParentBuilder == null, "CompositeBuilder.SetContainer() - \"m_oParentBuilder\" is not null");
			m_oParentBuilder = oCompositeBuilder;
            IUnknownBuilder oBuilder = null;

            foreach (string strType in m_oDictBuilders.Keys)
            {
                oBuilder = m_oDictBuilders[strType];
                m_oParentBuilder.RegisterInterface(strType, oBuilder);
            }
		}

		public ICompositeBuilder Container()
		{
			return m_oParentBuilder;
		}

		#endregion
	}
}
