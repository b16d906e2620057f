using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls
{
    /// <summary>
    /// Base of the selector's tab pages: the tab it shows and the container it belongs to.
    /// </summary>
    internal class TabStandard : UserControl
    {
        Tab m_Tab;
        TabContainerBase m_Container;

        internal void Init(Tab tab, TabContainerBase container)
        {
            m_Tab = tab;
            m_Container = container;
            Name = tab.Name;
        }

        internal Tab Tab
        {
            get { return m_Tab; }
        }

        internal TabContainerBase Container
        {
            get { return m_Container; }
        }

        /// <summary>
        /// Reloads what the page shows; called each time the page is selected.
        /// </summary>
        internal virtual void RefreshData()
        {
        }

        internal virtual bool IsValid()
        {
            return true;
        }

        internal virtual IApplicationSelectorResult GetResult()
        {
            return new Result(m_Tab == null ? eTabModel.Standard : m_Tab.TabModel);
        }
    }
}
