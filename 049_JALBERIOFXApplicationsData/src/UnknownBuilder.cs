/*
 * Base class for the builders: a builder created with a composite registers every interface its
 * concrete type implements, except IUnknownBuilder, with that composite. QueryInterface returns
 * this object if it implements the requested interface exactly, and otherwise asks the composite,
 * which may hand back another builder. A container can be set only once.
 */
using System;
using JALBERIO.Common.Application.Data;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data
{
	public abstract class UnknownBuilder : IUnknownBuilder
	{
		private ICompositeBuilder m_oParentBuilder = null;

		public UnknownBuilder()
		{
		}

		public UnknownBuilder(ICompositeBuilder oCompositeBuilder)
		{
			this.pSetContainer(oCompositeBuilder);
		}

		private void pSetContainer(ICompositeBuilder oCompositeBuilder)
		{
			Check.Assert(m_oParentBuilder == null, "UnknownBuilder.SetContainer() - \"m_oParentBuilder\" is not null");
			m_oParentBuilder = oCompositeBuilder;

			// GetInterfaces also lists interfaces inherited by other interfaces, so each of those
			// is registered too, and two builders sharing one make the composite's Add throw.
			foreach (Type oType in this.GetType().GetInterfaces())
			{
				if (oType != typeof(IUnknownBuilder))
				{
					m_oParentBuilder.RegisterInterface(oType, this);
				}
			}
		}

		#region IUnknownBuilder Members

		T IUnknownBuilder.QueryInterface<T>()
		{
			T oReturn = default(T);
			Type[] aoInterfaces = this.GetType().GetInterfaces();

			foreach (Type oType in aoInterfaces)
			{
				if (oType == typeof(T))
				{
					oReturn = this as T;
					break;
				}
			}
			// With no match and no container, the result is null.
			if (oReturn == null)
			{
				if (m_oParentBuilder != null)
				{
					oReturn = m_oParentBuilder.QueryInterface<T>();
				}
			}
			return oReturn;
		}

		void IUnknownBuilder.SetContainer(ICompositeBuilder oCompositeBuilder)
		{
			this.pSetContainer(oCompositeBuilder);
		}

		public ICompositeBuilder Container()
		{
			return m_oParentBuilder;
		}

		#endregion


	}
}
