using System.Collections.Generic;
using System.Xml.XPath;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.BACnet.Core;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

using XmlType = System.Xml.XPath;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Class BACnetProfileParserV5
	/// </summary>
	public class BACnetProfileParserV5 : ISectionParser
	{
        /// <summary>
        /// Gets the section identifier of section parser.
        /// </summary>
        /// <value>
		/// The section identifier of section parser.
		/// </value>
		public eApdSectionID ApdSectionID
		{
			get
			{
				return eApdSectionID.BACnetProfile;
			}
		}

		/// <summary>
        /// Gets the version no from which the parser implementation was made valid.
        /// </summary>
        /// <value>
        /// The version no from which the parser implementation was made valid.
        /// </value>
        public System.Version FromVersion
		{
			get
			{
				// BACnet profiles are read only from version 4.0.0 upward. Older files have no
				// reader for this section, and Find throws.
				return new System.Version(4, 0, 0);
			}
		}

		/// <summary>
        /// Gets the version no to which the parser implementation still remains valid.
        /// </summary>
        /// <value>
        /// The version no to which the parser implementation still remains valid.
        /// </value>
        public System.Version ToVersion
		{
			get
			{
				return new System.Version(int.MaxValue, int.MaxValue, int.MaxValue);
			}
		}

		/// <summary>
        /// Parses the specified x path document.
        /// </summary>
        /// <param name="oXPathDocument">The x path document.</param>
        /// <param name="oUnknownBuilder">The builder interface to build the property system or any other system.</param>
        /// <param name="oParseContext">The application data parser context.</param>
        /// <param name="oParseEventHandler">The parse event handler invoked to notify the status of parser implementation.</param>
        public virtual void Parse(XmlType.XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			//-- Make sure that the BACnet profile builder is supported.
			IBACnetProfileBuilder oBACnetProfileBuilder = oUnknownBuilder.QueryInterface<IBACnetProfileBuilder>();
			if (oBACnetProfileBuilder == null)
				return;

			//-- Notify the parsing status (if requested)
			if (oParseEventHandler != null)
				oParseEventHandler.HandleEvent(eParseEvent.BACnet_profile, 0);

			//-- Initialize parse-context & trace-all-incoming-event.
			XmlType.XPathNavigator oXmlNavigatorRoot = oXPathDocument.CreateNavigator();
			XmlType.XPathNavigator oXmlNavigatorNWPFXML = oXmlNavigatorRoot.SelectSingleNode("Configuration/NetworkProfiles/BACnetProfile");

			// A file without a BACnetProfile element adds no profile and never calls
			// SynchronizeBACnetProfile.
			if (oXmlNavigatorNWPFXML != null)
			{
				//-- Add general information for the Profile.
				eMeasureSystem eUnitSystem = (eMeasureSystem)System.Enum.Parse(typeof(eMeasureSystem), oXmlNavigatorNWPFXML.GetAttribute("UoM", ""));

				//-- Add BACnetProfile object holder
				oBACnetProfileBuilder.AddBACnetProfile(eUnitSystem);

				//-- Find all BACnet objects defined in the network project file
				XmlType.XPathNodeIterator oIteratorBACnetObjs = oXmlNavigatorNWPFXML.Select("Objs/Obj");
				while(oIteratorBACnetObjs.MoveNext())
				{
					string strObjId = oIteratorBACnetObjs.Current.GetAttribute("Id", "");
					IFXBACnetObject oBACnetObject = oBACnetProfileBuilder.AddBACnetObject(strObjId);

					//-- Find the properties of BACnet object
					_parseObjProperties(oBACnetObject, oIteratorBACnetObjs.Current, oBACnetProfileBuilder);
				}

				//-- Tell the Profile Builder that the update is done, then it can synchronize the new BACnet properties with FX properties
				oBACnetProfileBuilder.SynchronizeBACnetProfile();
			}
		}

		/// <summary>
        /// Updates FXBACnetProperty.
        /// </summary>
        /// <param name="obj">Base BACnet Object.</param>
        /// <param name="oNavigatorBACnetObj">x path document of BACnet Profile</param>
        /// <param name="bacnetProfileBuilder">The builder interface to build the property system or any other system.</param>
        protected void _parseObjProperties(IFXBACnetObject obj, XPathNavigator oNavigatorBACnetObj, IBACnetProfileBuilder bacnetProfileBuilder)
		{
			XPathNodeIterator oIteratorBACnetProps = oNavigatorBACnetObj.Select("Props/Prop");

			FXBACnetProperty property = null;
			while(oIteratorBACnetProps.MoveNext())
			{
				string strPropId	= oIteratorBACnetProps.Current.GetAttribute("Id", "");
				// The Id attribute is the numeric property identifier. A non-numeric or missing Id
				// throws here.
				eBACnetPropertyIdentifier	ePropId =  (eBACnetPropertyIdentifier)System.Convert.ToInt32(strPropId);

				// Looking up an Id the object does not define may give null. Such a property is
				// skipped.
				property = obj.GetPropertyById(ePropId);
				if(property == null)
					continue;

				// The order of the type tests matters. A property that implements more than one of
				// these interfaces is handled only by the first branch it matches.
				if(property is IFXBACnetItemProperty)
				{
					IFXBACnetItemProperty ItemProperty = (IFXBACnetItemProperty)property;

					// An explicit link stores the key of the linked item from FXItmKey and not a
					// literal value. Only linked properties carry a Commandable flag.
					if(ItemProperty.IsExplicitLink)
					{
						bacnetProfileBuilder.SetPropertyValue(property, oIteratorBACnetProps.Current.GetAttribute("FXItmKey", ""));

						// Commandable
						if(ItemProperty is IFXSwBACnetItemProperty)
							bacnetProfileBuilder.SetPropertyValue((IFXSwBACnetItemProperty)ItemProperty, System.Convert.ToBoolean(oIteratorBACnetProps.Current.GetAttribute("Commandable", "")));
					}
					else
					{
						bacnetProfileBuilder.SetPropertyValue(property, oIteratorBACnetProps.Current.GetAttribute("Value", ""));
					}
				}
				else if(property is IFXBACnetStatesProperty)
				{
					// StateText also records FXId in addition to the list of states. Every other
					// states property gets only the list.
					if(property.BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.StateText)
						bacnetProfileBuilder.SetPropertyValue(property, oIteratorBACnetProps.Current.GetAttribute("FXId", ""));

					bacnetProfileBuilder.SetPropertyValue((IFXBACnetStatesProperty)property, _parsePropertyStates(oIteratorBACnetProps.Current, bacnetProfileBuilder));
				}
				else if(property is IFXBACnetDeviceProperty)
				{
					bacnetProfileBuilder.SetPropertyValue((IFXBACnetDeviceProperty)property, oIteratorBACnetProps.Current.GetAttribute("Value", ""), System.Convert.ToBoolean(oIteratorBACnetProps.Current.GetAttribute("AppOverride", "")));
				}
				else if(property is IFXBACnetObjectProperty)
				{
					bacnetProfileBuilder.SetPropertyValue((IFXBACnetObjectProperty)property, oIteratorBACnetProps.Current.GetAttribute("ObjId", ""), oIteratorBACnetProps.Current.GetAttribute("ObjType", ""));
				}
				else
				{
					bacnetProfileBuilder.SetPropertyValue(property, oIteratorBACnetProps.Current.GetAttribute("Value", ""));
				}
			}
		}

		/// <summary>
		/// Parses state tags of xml to get list of states.
		/// </summary>
		/// <param name="oNavigatorBACnetObj">x path document of BACnet Profile</param>
		/// <param name="bacnetProfileBuilder">Profile builder</param>
		/// <returns></returns>
		protected List<IState> _parsePropertyStates(XPathNavigator oNavigatorBACnetObj, IBACnetProfileBuilder bacnetProfileBuilder)
		{
			List<IState> lstState = new List<IState>();
			XPathNodeIterator oIteratorBACnetObjStates = oNavigatorBACnetObj.Select("States/State");
			while(oIteratorBACnetObjStates.MoveNext())
			{
				// A state value must fit in a byte, 0 to 255. A larger or non-numeric value throws
				// and stops the whole profile parse.
				byte actStateValue = System.Convert.ToByte(oIteratorBACnetObjStates.Current.GetAttribute("Value", ""));
				string actStateName = oIteratorBACnetObjStates.Current.GetAttribute("Name", "");
                IState state = JALBERIO.Common.Types.TypeBuilder.GetInstance().BuildState(actStateName, actStateValue);
				lstState.Add(state);
			}

			return lstState;
		}

	}
}
