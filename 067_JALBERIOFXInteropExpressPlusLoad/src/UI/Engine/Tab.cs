namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine
{
    /// <summary>
    /// Describes one tab of the selector: its caption, id, details text and the action it stands for.
    /// </summary>
    class Tab
    {
        string m_Name;
        string m_Id;
        string m_Details;
        eTabModel m_TabModel;
        bool m_Selected;

        public Tab(string name, string id, string details, eTabModel tabModel)
        {
            m_Name = name;
            m_Id = id;
            m_Details = details;
            m_TabModel = tabModel;
        }

        public string Name { get { return m_Name; } }
        public string Id { get { return m_Id; } }
        public string Details { get { return m_Details; } }
        public eTabModel TabModel { get { return m_TabModel; } }

        public bool Selected
        {
            get { return m_Selected; }
            set { m_Selected = value; }
        }
    }
}
