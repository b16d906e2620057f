/*
 * Serializes a container element as the base element XML extended with four optional child lists:
 * contained elements, connections, continuations and graphic objects, appended in that order. Each
 * list comes from a dedicated serializer created on every call. Contained containers are written
 * by a new instance of this class, so nesting recurses to any depth. The base profile and header
 * steps are overridden to choose a macro profile writer and the container header, which adds the
 * description.
 */
namespace JALBERIO.FX.Applications.Data.Serializers
{
	using System.Collections.Generic;
	using System.Xml;

	using JALBERIO.Common.Macro;
	using JALBERIO.Utilities.Collections.Generics;
	using JALBERIO.Utilities.Xml;

	public class ApdContainerElementSerializer : ApdAppElementSerializer
	{
		protected const string XML_ELEM_CONTAINERELEMENT_APPELEMENTS_DEFAULT = "AppObjects";

		#region Data
		/// <summary>
		/// Name of the element that wraps the contained elements; "AppObjects" unless another name
		/// is passed.
		/// </summary>
		protected string sAppElementsListName;
		#endregion

		#region Constructors
		public ApdContainerElementSerializer(string defaultName, string defaultElementsName) : base(defaultName)
		{
			this.sAppElementsListName = defaultElementsName;
		}

		/// <summary>
		/// Defaults: the element itself is named "AppObject" and its child list "AppObjects".
		/// </summary>
		public ApdContainerElementSerializer() : this("AppObject", ApdContainerElementSerializer.XML_ELEM_CONTAINERELEMENT_APPELEMENTS_DEFAULT) { }
		#endregion

		#region Methods
		public XmlElement Serialize(XmlDocument destDoc, IContainerElement oContainerElement)
		{
			// The base content is written first; each of the Inner steps below may yield null for
			// an empty list, and their results follow in fixed order.
			XmlElement oContainerElementElement = base.Serialize(destDoc, oContainerElement);

			//App Elements
			var appElementElements = this.InnerSerializeApplicationElements(destDoc, oContainerElement.AppElements);
			destDoc.AppendNode(oContainerElementElement, appElementElements);

			//Connections
			var connectionsElement = this.InnerSerializeConnections(destDoc, oContainerElement);
			destDoc.AppendNode(oContainerElementElement, connectionsElement);

			//ContinuationItems
			var continuationsElement = this.InnerSerializeContinuations(destDoc, oContainerElement.Continuations);
			destDoc.AppendNode(oContainerElementElement, continuationsElement);

			//Graphic Objects
			var graphicObjectsElement = this.InnerSerializeGraphicObjects(destDoc, oContainerElement.GraphicElements);
			destDoc.AppendNode(oContainerElementElement, graphicObjectsElement);

			return oContainerElementElement;
		}

		protected override XmlElement InnerSerializeProfile(XmlDocument destDoc, IApplicationElement oAppElement)
		{
			ApdProfileSerializer oSerializer;

			// Macro objects get the macro profile serializer and every other element gets the
			// plain one, both under the same profile element name.
			if (oAppElement is JALBERIO.Common.Objects.IMacroObject)
			{
				oSerializer = new ApdMacroProfileSerializer(XML_ELEM_APPELEMENT_PROFILE);
			}
			else
			{
				oSerializer = new ApdProfileSerializer(XML_ELEM_APPELEMENT_PROFILE);
			}

			return oSerializer.Serialize(destDoc, oAppElement);
		}

		protected override XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationElement oAppElement)
		{
			// Passes this serializer's element name on, so the header matches the element being
			// written.
			ApdAppElementHeaderSerializer oAppElementHeaderSerializer = new ApdContainerElementHeaderSerializer(this.m_sAppElementName);
			return oAppElementHeaderSerializer.Serialize(destDoc, oAppElement);
		}

		protected XmlElement InnerSerializeApplicationElements(XmlDocument destDoc, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationElement> elements)
		{
			XmlElement applicationElementListEl = null;

			// An empty list yields null instead of an empty wrapper element.
			if (elements.Count > 0)
			{
				applicationElementListEl = destDoc.CreateElement(this.sAppElementsListName);

				foreach (IApplicationElement appEl in elements)
				{
					var appElementEl = this.InnerSerializeContainedElement(destDoc, appEl);
					destDoc.AppendNode(applicationElementListEl, appElementEl);
				}
			}

			return applicationElementListEl;
		}

		protected XmlElement InnerSerializeConnections(XmlDocument destDoc, IContainerElement oContainer)
		{
			ApdConnectionSerializer connectionSerializer = new ApdConnectionSerializer();
			return connectionSerializer.Serialize(destDoc, oContainer);
		}

		protected XmlElement InnerSerializeContinuations(XmlDocument destDoc, JALBERIO.Common.Drawing.IContinuations continuations)
		{
			ApdContinuationsSerializer continuationsSerializer = new ApdContinuationsSerializer();
			return continuationsSerializer.Serialize(destDoc, continuations);
		}

		protected XmlElement InnerSerializeGraphicObjects(XmlDocument destDoc, IList<JALBERIO.Common.Drawing.IGraphicObject> graphicObjects)
		{
			ApdGraphicObjectsSerializer graphicObjectsSerializer = new ApdGraphicObjectsSerializer();
			return graphicObjectsSerializer.Serialize(destDoc, graphicObjects);
		}

		/// <summary>
		/// Chooses the serializer per child. A container recurses through a fresh default
		/// ApdContainerElementSerializer, so nested containers use the default names "AppObject"
		/// and "AppObjects" whatever this instance was built with. Any other element goes through
		/// ApdAppElementSerializer.
		/// </summary>
		protected virtual XmlElement InnerSerializeContainedElement(XmlDocument destDoc, IApplicationElement appElement)
		{
			IContainerElement ce = appElement as IContainerElement;
			if (ce != null)
			{
				return (new ApdContainerElementSerializer()).Serialize(destDoc, ce);
			}
			else
			{
				return (new ApdAppElementSerializer()).Serialize(destDoc, appElement);
			}
		}
		#endregion
	}
}
