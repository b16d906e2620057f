/*
 * Parses 5.x Displays sections through the 4.x flow of master plus slaves. It changes only the
 * accepted version range and the attribute that holds the display mode.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Applications.Data
{
	public class DisplaysParserV5 : DisplaysParserV4
	{
		#region DisplaysParserV4

		public override Version FromVersion
		{
			get { return new Version(5, 0, 0); }
		}

		public override Version ToVersion
		{
			get { return new Version(5, Int32.MaxValue, Int32.MaxValue); }
		}

		protected override eFXDisplayMode DoParseDisplayType(XPathNavigator oNavigatorDisplay)
		{
			// 5.x documents carry the display mode in "Type" rather than the 4.x "DisplayType".
			// The assertion and the by-name Enum.Parse behave as in the base class.
			String strAttrDisplayMode = oNavigatorDisplay.GetAttribute("Type", "");
			Check.Assert(!String.IsNullOrEmpty(strAttrDisplayMode), @"Unable to find ""Type"" attribute");

			return (eFXDisplayMode)Enum.Parse(typeof(eFXDisplayMode), strAttrDisplayMode);
		}

		#endregion
	}
}
