/*
 * Builds one DotNetBar tab control, adds a panel and tab item per page, and shows or hides tabs by
 * ID, hiding the whole control once no tab is visible. Tab captions are looked up as resource
 * keys, falling back to the key itself. Callers add pages, then fetch the control with
 * GetDotNetBarTabControl to place it.
 */
using System.Text;
using System.Resources;
using DevComponents.DotNetBar;
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.CommPro.UI.Layout
{
  public class TabCreatorHepler
    {
        private DevComponents.DotNetBar.TabControl _TabControl;  
        private ResourceManager _rsM;

        /// <summary>
        /// resMgr may be null, in which case every caption is the raw key.
        /// </summary>
        public TabCreatorHepler(System.Resources.ResourceManager resMgr)
        {
          _TabControl = new DevComponents.DotNetBar.TabControl();
          _TabControl.Style = eTabStripStyle.RoundHeader;  
          _TabControl.Dock = DockStyle.Fill;
          _TabControl.CanReorderTabs = false;
          _rsM = resMgr;
        }
        public void AddTabPage(string TabPagID, string TabPageName, Icon PageIcon, Control ControlToAdd, bool Visible)
        {  
           // The caller's control fills the panel, and the panel fills the tab body.
           TabControlPanel panel = new TabControlPanel();
           if (ControlToAdd != null)
              panel.Controls.Add(ControlToAdd);
           panel.Dock = DockStyle.Fill;

           TabItem itm     =  new TabItem();
           itm.AttachedControl = panel;
           itm.Text        = GetTextFromKey(TabPageName);
           itm.Name        =  TabPagID;
           itm.Visible     = Visible;
           if (PageIcon != null)
              itm.Icon        = PageIcon;

           // The panel goes into Controls and the item into Tabs; AttachedControl links the two.
           _TabControl.Controls.Add(panel);
           _TabControl.Tabs.Add(itm);
        }
        public DevComponents.DotNetBar.TabControl GetDotNetBarTabControl()
        {
          return _TabControl; 
        }
        public void SetTabPageState(string TabPagID, bool Visible)
        { 
          // Only the first tab whose Name matches is changed; an unknown ID changes no tab but
          // still reaches the check below.
          for (int i = 0; i < _TabControl.Tabs.Count; i++)
          {
            if (_TabControl.Tabs[i].Name == TabPagID)
            { 
              _TabControl.Tabs[i].Visible = Visible;
              _TabControl.Refresh();
              break;
            }
          }
          // For example, hiding the last visible tab of two hides the whole control, and showing
          // either one again brings it back.
          bool AllFalse = true;
          for (int i = 0; i < _TabControl.Tabs.Count; i++)
          {
            if (_TabControl.Tabs[i].Visible == true)
              AllFalse = false;
          }
          _TabControl.Visible = !AllFalse;
        }
        private  string GetTextFromKey(string Key)
        { 	
	                   string str;
                       // If GetString throws, the key is used as the caption.
                       if (_rsM!=null)
                       try
                        {
		                     str =_rsM.GetString(Key);
		
	                       }
                        catch
                        {
		                    str = Key.ToString();
	                     }
                        else
                        {
                          return Key; 
                        }
            return str;
        }
    }
}
