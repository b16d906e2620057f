using System;
using System.Collections.Generic;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Types;
using System.Xml.XPath;

using XmlType = System.Xml.XPath;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Class ContidionsParserV5.
	/// </summary>
    public class ContidionsParserV5 : ISectionParser
	{
        #region private const strings

		private const string XML_CONDITIONS				= @"Conditions";
		private const string XML_CONDITION				= @"Condition";
        /// <summary>
        /// Holds the same text as XML_CONDITION. The loop selects Condition children of Conditions
        /// through this constant.
        /// </summary>
        private const string XML_ELEM_CONDITION_ITEM = @"Condition";
        private const string XML_RELATED_ELEMENTS = @"RelatedElements";
        private const string XML_ELEM_RELATED_ELEMENT = @"Element";
		private const string XML_ATTR_CONDITION_NAME	= @"Name";
		/// <summary>
		/// Condition descriptions are not read here. Only the name, the expression and the related
		/// keys reach the builder.
		/// </summary>
		private const string XML_ATTR_CONDITION_DESCRIPTION = @"Description";
		private const string XML_ELEM_CONDITION_EXPRESSION = @"Expression";
		private const string XML_ATTR_RELATED_ELEMENT_KEY = @"Key";
		#endregion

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
				return eApdSectionID.Conditions;
			}
		}

		/// <summary>
		/// Gets the version no from which the parser implementation was made valid.
		/// </summary>
		/// <value>
		/// The version No. from which the parser implementation was made valid.
		/// </value>
		public Version FromVersion
		{
			get
			{
				return new Version(5, 0, 0);
			}
		}

		/// <summary>
		/// Gets the version no to which the parser implementation still remains valid.
		/// </summary>
		/// <value>
		/// The version No. to which the parser implementation still remains valid.
		/// </value>
		public Version ToVersion
		{
			get
			{
				return new Version(int.MaxValue, int.MaxValue, int.MaxValue);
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
            //-- Make sure the condition builder is supported.
            IConditionsBuilder oConditionBuilder = oUnknownBuilder.QueryInterface<IConditionsBuilder>();
            if (oConditionBuilder == null)
                return;
            if (oParseEventHandler != null)
                oParseEventHandler.HandleEvent(eParseEvent.Template_conditions, 0);

			try
			{
				XmlType.XPathNavigator oXmlNavigatorRoot = oXPathDocument.CreateNavigator();
				XmlType.XPathNavigator oXmlNavigatorConditions = oXmlNavigatorRoot.SelectSingleNode("Configuration/TemplateInfo/Conditions");

				if (oXmlNavigatorConditions != null)
				{
                    //-- Add a container.
                    oConditionBuilder.AddIConditionContainer();

                    XmlType.XPathNodeIterator oXmlIteratorConditions = oXmlNavigatorConditions.Select(XML_ELEM_CONDITION_ITEM);
                    while (oXmlIteratorConditions.MoveNext())
                    {
                        string strName = oXmlIteratorConditions.Current.GetAttribute(XML_ATTR_CONDITION_NAME, "");
                        string strExpression = Utility.GetXmlElementValue(oXmlIteratorConditions.Current, XML_ELEM_CONDITION_EXPRESSION);
                        // A condition without RelatedElements still gets an empty list and never a
                        // null one.
                        IList<string> oListRelatedElementKeys = new List<string>();
                        XmlType.XPathNavigator oXmlNavigatorRelatedElementKeys = oXmlIteratorConditions.Current.SelectSingleNode(XML_RELATED_ELEMENTS);
                        if (oXmlNavigatorRelatedElementKeys != null)
                        {
                            oListRelatedElementKeys = _getRelatedElementKeys(oXmlNavigatorRelatedElementKeys);
                        }
                        oConditionBuilder.AddCondition(strName, strExpression, oListRelatedElementKeys);
                    }
				}
			}
			catch (Exception oException)
			{
				throw new InvalidSectionParserException("Errors occured in ContidionsParserV5", oException);
			}
		}

        /// <summary>
        /// Gets the related element keys.
        /// </summary>
        /// <param name="oNavigatorRelatedKeys">The o navigator related keys.</param>
		/// <returns></returns>
		protected IList<string> _getRelatedElementKeys(XmlType.XPathNavigator oNavigatorRelatedKeys)
		{
			//-- Build a string-collection for related keys.
            IList<string> oList = new List<string>();
            XmlType.XPathNodeIterator oIteratorElement = oNavigatorRelatedKeys.Select(XML_ELEM_RELATED_ELEMENT);
			while (oIteratorElement.MoveNext())
			{
                //-- Retrieve desired data.
                string strElementKey = oIteratorElement.Current.GetAttribute(XML_ATTR_RELATED_ELEMENT_KEY, "");
                //-- Add to the list.
                oList.Add(strElementKey);
			}
			return oList;
		}
    }
}
