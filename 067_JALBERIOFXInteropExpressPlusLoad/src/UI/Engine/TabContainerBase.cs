/*
 * Holds the template path and category set given at construction, plus a tab collection created on
 * first use. Dispose clears the selection on each tab before disposing that collection.
 */
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility;


namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine
{
    class TabContainerBase
    {
        string m_TemplatePath;

        DefaultCategories m_Categories;
        Tabs mTabs;

        
        public TabContainerBase(DefaultCategories categories, string oTemplatePath)
        {
            m_TemplatePath = oTemplatePath;
            m_Categories = categories;
        }

        internal DefaultCategories Categories
        {
            get
            {
                return m_Categories;
            }
        }

        public string TemplatePath
        {
            get
            {
                return m_TemplatePath;
            }
        }

        internal Tabs Tabs
        {
            get
            {
                // Created on first access, so every reader, including Dispose, gets a non-null
                // collection even if no tab was ever added.
                if (mTabs == null)
                    mTabs = new Tabs();
                return mTabs;
            }
        }

        internal void Dispose()
        {
            foreach (Tab c in this.Tabs)
            {
                c.Selected = false;
            }

            this.Tabs.Dispose();
        }

    }
}
