/*
 * Writes a container's continuations, each linking one master item to slave items that feed
 * further targets, under a Continuations element. Serialize returns null for an empty collection.
 * Otherwise each continuation becomes a Continuation element with Id and Name, a Master child with
 * its key, optional source key and graphic info, and a Slaves child listing each slave with its
 * targets and their extrapoints. Overridable hooks can skip whole continuations or single slaves,
 * and the graphic and extrapoint writers can be replaced.
 */
namespace JALBERIO.FX.Applications.Data.Serializers
{
	using System.Xml;

	using JALBERIO.Common.Drawing;
	using JALBERIO.Common.Items;
	using JALBERIO.Utilities.Xml;

	public class ApdContinuationsSerializer
	{
		protected const string XML_ELEM_CONTINUATIONS = "Continuations";

		protected const string XML_ELEM_CONTINUATION = "Continuation";

		protected const string XML_ELEM_CONTINUATION_MASTER = "Master";

		protected const string XML_ELEM_CONTINUATION_SLAVES = "Slaves";
		protected const string XML_ELEM_CONTINUATION_SLAVE = "Slave";
		protected const string XML_ELEM_CONTINUATION_SLAVE_TARGETS = "Targets";
		protected const string XML_ELEM_CONTINUATION_SLAVE_TARGET = "Target";

		#region Data
		/// <summary>
		/// Name of the wrapper element; "Continuations" unless another name is passed.
		/// </summary>
		protected string m_sContinuationsElementName;
		#endregion

		#region Constructors
		public ApdContinuationsSerializer(string defaultName)
		{
			this.m_sContinuationsElementName = defaultName;
		}

		public ApdContinuationsSerializer() : this(XML_ELEM_CONTINUATIONS) { }
		#endregion

		#region Methods
		public virtual XmlElement Serialize(XmlDocument destDoc, IContinuations continuations)
		{
			XmlElement oContinuationsEl = null;

			// An empty collection yields null rather than an empty wrapper element.
			if (continuations.Count > 0) {
				oContinuationsEl = destDoc.CreateElement(this.m_sContinuationsElementName);
				foreach (IContinuation oContinuation in continuations) {
					this.pSerializeContinuation(destDoc, oContinuationsEl, oContinuation);
				}
			}

			return oContinuationsEl;
		}

		private void pSerializeContinuation(XmlDocument destDoc, XmlElement oRootEl, IContinuation oContinuation) 
		{
			// When the hook rejects a continuation, nothing at all is written for it.
			if (!this.DoCheckContinuationSerialization(oContinuation)) {
				return;
			}

			XmlElement oContinuationMasterEl;
			XmlElement oContinuationSlavesEl;

			// Create Continuation Node
			XmlElement oContinuationEl = destDoc.CreateElement(ApdContinuationsSerializer.XML_ELEM_CONTINUATION);
			// The element is attached before it is filled, so the children added below land
			// directly in the document tree.
			oRootEl.AppendChild(oContinuationEl);
			oContinuationEl.SetAttribute("Id", oContinuation.Id);
			oContinuationEl.SetAttribute("Name", oContinuation.Name);

			// Create Continuation Master Node
			oContinuationMasterEl = destDoc.AddNode(oContinuationEl, ApdContinuationsSerializer.XML_ELEM_CONTINUATION_MASTER);
			// Master is read without a null check, so every continuation reaching this point needs
			// one.
			oContinuationMasterEl.SetAttribute("Key", oContinuation.Master.Key);
			// SourceKey is written only when the master has a source; a master with no incoming
			// wire carries just Key.
			if (oContinuation.Master.Source != null) {
				oContinuationMasterEl.SetAttribute("SourceKey", ((oContinuation.Master.Source) as IApplicationItem).Key);
			}
			this.DoSerializeGraphicInfo(destDoc, oContinuationMasterEl, oContinuation.Master);

			// Create Continuation Slaves
			if (oContinuation.Slaves.Count > 0) {
				oContinuationSlavesEl = destDoc.AddNode(oContinuationEl , ApdContinuationsSerializer.XML_ELEM_CONTINUATION_SLAVES);

				foreach (IContinuationSlave oContinuationSlave in oContinuation.Slaves) {
					if (!this.DoCheckContinuationSlaveSerialization(oContinuationSlave)) {
						continue;
					}

					XmlElement oContinuationSlaveEl = destDoc.AddNode(oContinuationSlavesEl, ApdContinuationsSerializer.XML_ELEM_CONTINUATION_SLAVE);
					oContinuationSlaveEl.SetAttribute("Key", oContinuationSlave.Key);

					//Serialize Targets ==================
					if (oContinuationSlave.Targets.Count > 0) {
						XmlNode oContinuationSlaveTargetsEl = destDoc.AddNode(oContinuationSlaveEl, ApdContinuationsSerializer.XML_ELEM_CONTINUATION_SLAVE_TARGETS);

						foreach (ITarget target in oContinuationSlave.Targets) {
							IApplicationItem oTrgItem = (target as IApplicationItem);
							XmlElement oContinuationSlaveTargetEl = destDoc.AddNode(oContinuationSlaveTargetsEl, ApdContinuationsSerializer.XML_ELEM_CONTINUATION_SLAVE_TARGET);
							oContinuationSlaveTargetEl.SetAttribute("Key", oTrgItem.Key);
							this.DoSerializeExtrapoints(destDoc, oContinuationSlaveTargetEl, oTrgItem as IGraphicTarget);
						}
					}
					//=====================================

					this.DoSerializeGraphicInfo(destDoc, oContinuationSlaveEl, oContinuationSlave);
				}
			}
		}
		
		/// <summary>
		/// Hook for skipping a whole continuation; the base accepts all of them.
		/// </summary>
		protected virtual bool DoCheckContinuationSerialization(IContinuation oContinuation)
		{
			return true;
		}

		/// <summary>
		/// Hook for skipping single slaves; the base accepts all of them.
		/// </summary>
		protected virtual bool DoCheckContinuationSlaveSerialization(IContinuationSlave oContinuationSlave)
		{
			return true;
		}

		/// <summary>
		/// Appends the full graphic info of a master or slave, as built by
		/// ApdGraphicInfosSerializer.
		/// </summary>
		protected virtual void DoSerializeGraphicInfo(XmlDocument destDoc, XmlElement oRootEl, ICanvasElement item)
		{
			ApdGraphicInfosSerializer serializer = new ApdGraphicInfosSerializer();
			oRootEl.AppendChild(serializer.Serialize(destDoc, item));
		}

		/// <summary>
		/// Writes extrapoints the same way as the connection serializer: a new graphic-info element
		/// holding only the target's extrapoints.
		/// </summary>
		protected virtual void DoSerializeExtrapoints(XmlDocument destDoc, XmlElement oRootEl, IGraphicTarget trg)
		{
			ApdGraphicInfosSerializer serializer = new ApdGraphicInfosSerializer();
			XmlNode elExtrapoints = serializer.CreateGraphicInfoElement(destDoc);
			serializer.SerializeExtrapoints(destDoc, elExtrapoints as XmlElement, trg);
			oRootEl.AppendChild(elExtrapoints);
		}
		#endregion
	}
}
