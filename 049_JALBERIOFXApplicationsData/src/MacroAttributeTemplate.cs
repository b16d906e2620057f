/*
 * Carries the data for one macro attribute (setpoint) item: its container, item key, name, value,
 * canvas location and the links attached to it. All values come through the constructor and are
 * exposed read-only.
 */
using System.Collections.Generic;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;
using Drawing = JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data
{
	public class MacroAttributeTemplate
	{
		#region Public Properties

		public string ItemKey
		{
			get
			{
				return m_ItemKey;
			}
		}

		public IHandle<IContainerElement> HandleContainer
		{
			get
			{
				return m_Container;
			}
		}
		
		/// <summary>
		/// Gets the location
		/// </summary>
		/// <returns>Point</returns>
		public Drawing.GraphicPoint Location
		{
			get
			{
				return m_Location;
			}
		}

		public IList<LinkInfo> LinkInfoList
		{
			get
			{
				return m_LinkInfoList;
			}
		}

		public string Value
		{
			get
			{
				return m_Value;
			}
		}

		public string Name
		{
			get
			{
				return m_Name;
			}
		}

		#endregion

		#region Constructors

		/// <summary>
		/// The link list is kept by reference, so later changes the caller makes to it show through
		/// LinkInfoList.
		/// </summary>
		public MacroAttributeTemplate(IHandle<IContainerElement> oHandleContainer, string sItemKey, string sName, string sValue, IList<LinkInfo> oLinkInfoList, Drawing.GraphicPoint oPosition)
		{
            m_Container = oHandleContainer;
            m_Name = sName;
            m_Value = sValue;
            m_ItemKey = sItemKey;
            m_LinkInfoList = oLinkInfoList;
            m_Location = oPosition;
		}

		#endregion

		#region Private Data Members

		//specific attribute parameter fields:
        private string m_Name;      //setpoint name
        private string m_Value;     //setpoint value
        private IList<LinkInfo> m_LinkInfoList; //connections
        private Drawing.GraphicPoint m_Location;  //setpoint location on macro editor canvas
        private IHandle<IContainerElement> m_Container;
        private string m_ItemKey;

		#endregion
	}
}
