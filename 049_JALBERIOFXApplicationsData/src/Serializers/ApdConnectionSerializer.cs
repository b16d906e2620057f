/*
 * Builds one flat Connections element that lists the wires of a container as Connection children.
 * Each Connection carries SourceKey and TargetKey attributes and a graphic-info child holding the
 * target's extrapoints. Serialize looks at three groups in turn: the container's own inputs and
 * their struct fields as sources, the container's outputs as targets, and the inputs of each
 * contained element as targets. Each pair goes through pSerializeConnection, which asks the
 * overridable DoCheckConnectionSerialization hook before writing anything.
 */
namespace JALBERIO.FX.Applications.Data.Serializers
{
	using System.Xml;

	using JALBERIO.Common.Drawing;
	using JALBERIO.Common.Macro;
	using JALBERIO.Common.Items;
	using JALBERIO.Utilities.Xml;

	public class ApdConnectionSerializer
	{
		protected const string XML_ELEM_CONNECTIONS = "Connections";
		protected const string XML_ELEM_CONNECTION = "Connection";

		protected const string XML_ATTR_SOURCE_KEY = "SourceKey";
		protected const string XML_ATTR_TARGET_KEY = "TargetKey";

		protected const string XML_ELEM_CONTINUATION_SLAVE = "Slave";
		protected const string XML_ELEM_CONTINUATION_SLAVE_TARGETS = "Targets";
		protected const string XML_ELEM_CONTINUATION_SLAVE_TARGET = "Target";

		#region Data
		/// <summary>
		/// Set by both constructors; the parameterless one stores "Connections".
		/// </summary>
		protected string m_sConnectionsElementName;
		#endregion

		#region Constructors
		public ApdConnectionSerializer(string defaultName) {
			this.m_sConnectionsElementName= defaultName;
		}

		public ApdConnectionSerializer() : this(XML_ELEM_CONNECTIONS) { }
		#endregion

		#region Methods
		public virtual XmlElement Serialize(XmlDocument destDoc, IContainerElement oContainer)
		{
			// Counts every pair handed to pSerializeConnection, and is used only to decide whether
			// null is returned.
			int nConnections = 0;
			XmlElement oConnectionsEl = null;

			oConnectionsEl = destDoc.CreateElement(ApdConnectionSerializer.XML_ELEM_CONNECTIONS);

			// Iterate on Source items
			foreach (IApplicationItem srcItem in oContainer.Inputs) {

				// Every container input is treated as an ISource; an input that does not implement
				// it throws InvalidCastException here.
				ISource src = (ISource)srcItem;
				
				// Serialize Normal Source connections
				if (src.Targets != null && src.Targets.Count > 0) {
					foreach (ITarget trg in src.Targets) {
						pSerializeConnection(destDoc, oConnectionsEl, (src as IApplicationItem), (trg as IApplicationItem));
						nConnections++;
					}
				}

				// Serialize Struct Fields connections
				IApplicationItem oItem = src as IApplicationItem;
				// Struct fields are wired separately, each field acting as its own source, so a
				// struct whose two fields each feed one target adds two Connection elements
				// besides the struct's own.
				if (oItem.Fields != null) {
					foreach (IFieldItem field in oItem.Fields) {
						ISource oFieldSource = (ISource)field;
						if (oFieldSource.Targets != null && oFieldSource.Targets.Count > 0) {
							foreach (ITarget oFieldTarget in oFieldSource.Targets) {
								pSerializeConnection(destDoc, oConnectionsEl, (oFieldSource as IApplicationItem), (oFieldTarget as IApplicationItem));
								nConnections++;
							}
						}
					}
				}
			}

			// Iterate on Output items 
			foreach (IApplicationItem oOutputItem in oContainer.Outputs) {
				// Outputs are written from the target side: each output that has a source yields
				// one (source, output) pair, covering wires that end at the container boundary.
				ITarget oTarget = (ITarget)oOutputItem;

				// Serialize only sources
				if (oTarget.Source != null) {
					pSerializeConnection(destDoc, oConnectionsEl, (oTarget.Source as IApplicationItem), (oTarget as IApplicationItem));
					nConnections++;
				}
			}

			// Serialize Inputs of contained app elements
			foreach (IApplicationElement oContainedElement in oContainer.AppElements) {
				foreach (IApplicationItem oContainedInputItem in oContainedElement.Inputs) {
					// Wires into contained elements are looked up from their receiving end, so a
					// wire between two sibling elements is emitted once, from the input it enters.
					var oSource = (oContainedInputItem as ITarget).Source;
					if (oSource != null) {
						IApplicationItem oSourceItem = (IApplicationItem) oSource;

						// Continuation connections must be serialized in the right continuation element,
						// here we serialize only normal connections:
						if (oSourceItem.Direction == eDirection.Output) {
							pSerializeConnection(destDoc, oConnectionsEl, oSourceItem, oContainedInputItem);
							nConnections++;
						}
					}
				}
			}

			// When no pair was counted, the caller gets null rather than an empty Connections
			// element.
			if (nConnections == 0) {
				oConnectionsEl = null;
			}

			return oConnectionsEl;
		}

		/// <summary>
		/// Appends one Connection child to oRootEl only when the hook allows the pair; a rejected
		/// pair leaves nothing in the output. The extrapoints come from trg as IGraphicTarget,
		/// which is null for a target that does not implement it.
		/// </summary>
		private void pSerializeConnection(XmlDocument destDoc, XmlElement oRootEl, IApplicationItem src, IApplicationItem trg)
		{
			if (DoCheckConnectionSerialization(src, trg)) {
				XmlElement oConnectionEl = destDoc.AddNode(oRootEl, ApdConnectionSerializer.XML_ELEM_CONNECTION);
				oConnectionEl.SetAttribute(ApdConnectionSerializer.XML_ATTR_SOURCE_KEY, src.Key);
				oConnectionEl.SetAttribute(ApdConnectionSerializer.XML_ATTR_TARGET_KEY, trg.Key);
				this.DoSerializeExtrapoints(destDoc, oConnectionEl, trg as IGraphicTarget);
			}
		}

		/// <summary>
		/// Wraps the target's extrapoints in a newly created graphic-info element and appends it
		/// under the Connection element.
		/// </summary>
		protected virtual void DoSerializeExtrapoints(XmlDocument destDoc, XmlElement oRootEl, IGraphicTarget trg)
		{
			ApdGraphicInfosSerializer serializer = new ApdGraphicInfosSerializer();
			XmlNode elExtrapoints = serializer.CreateGraphicInfoElement(destDoc);
			serializer.SerializeExtrapoints(destDoc, elExtrapoints as XmlElement, trg);
			oRootEl.AppendChild(elExtrapoints);
		}

		/// <summary>
		/// Filter hook called once per pair; the base accepts every connection.
		/// </summary>
		protected virtual bool DoCheckConnectionSerialization(IApplicationItem oSourceItem, IApplicationItem oTargetItem)
		{
			return true;
		}
		#endregion
	}
}
