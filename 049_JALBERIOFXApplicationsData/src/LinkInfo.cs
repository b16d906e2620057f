/*
 * Describes one link between a source and a target by string keys, with its extra path points as
 * text and, optionally, the continuation master and slave it passes through. The constructor used
 * sets the mode. IndexBased builds the keys from type, index and subindex within a container;
 * KeyBased takes ready-made keys and has no container.
 */
using System;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;

namespace JALBERIO.FX.Applications.Data
{
    public class LinkInfo
    {
		#region Fields

		internal enum eMode
		{
			KeyBased,
			IndexBased
		}

		#endregion

		#region Internal Properties

		internal eMode Mode
		{
			get
			{
				return m_eMode;
			}
		}

		internal IHandle<IContainerElement> HandleContainer
		{
			get
			{
				return m_oHandleContainer;
			}
		}

		internal string SourceKey
		{
			get
			{
				return m_strSourceKey;
			}
		}

		internal string TargetKey
		{
			get
			{
				return m_strTargetKey;
			}
		}

		internal string ExtraPoints
		{
			get
			{
				return m_strExtraPoints;
			}
		}

		/// <summary>
		/// Null until set after construction; neither constructor assigns the continuation handles.
		/// </summary>
		internal IHandle<IContinuationMaster> ContinuationMaster
		{
			get
			{
				return m_oContMaster;
			}
			set
			{
				m_oContMaster = value;
			}
		}

		internal IHandle<IContinuationSlave> ContinuationSlave
		{
			get
			{
				return m_oContSlave;
			}
			set
			{
				m_oContSlave = value;
			}
		}

		#endregion

		#region Constructors

		internal LinkInfo(IHandle<IContainerElement> oHandleContainer,
			string strSourceType, string strSourceIndex, string strSourceSubIndex,
			string strTargetType, string strTargetIndex, string strTargetSubIndex,
			string strExtraPoints)
		{
			eMode eMode = eMode.IndexBased;

			m_eMode = eMode;
			m_oHandleContainer = oHandleContainer;
			// Type "I", index "2" and subindex "0" give the key "I|2|0". The parts are joined as
			// given, with no check for '|' inside them.
			m_strSourceKey = strSourceType + "|" + strSourceIndex + "|" + strSourceSubIndex;
			m_strTargetKey = strTargetType + "|" + strTargetIndex + "|" + strTargetSubIndex;
			m_strExtraPoints = strExtraPoints;
		}

		internal LinkInfo(string strSourceKey, string strTargetKey, string strExtraPoints)
		{
			eMode eMode = eMode.KeyBased;

			m_eMode = eMode;
			// Key-based links carry no container handle, so HandleContainer is null in this mode.
			m_oHandleContainer = null;
			m_strSourceKey = strSourceKey;
			m_strTargetKey = strTargetKey;
			m_strExtraPoints = strExtraPoints;
		}

		#endregion

		#region Private Data Members

		private eMode m_eMode;
		private IHandle<IContainerElement> m_oHandleContainer;
		private String m_strSourceKey;
		private String m_strTargetKey;
		private String m_strExtraPoints;

		// For continuations
		private IHandle<IContinuationMaster> m_oContMaster;
		private IHandle<IContinuationSlave> m_oContSlave;

		#endregion
    }
}
