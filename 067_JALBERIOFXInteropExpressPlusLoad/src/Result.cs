using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    /// <summary>
    /// Outcome of one tab of the selector; the derived results add the tab's data.
    /// </summary>
    public class Result : IApplicationSelectorResult
    {
        eResultStatus m_Status;
        eTabModel m_TabModel;

        public Result(eTabModel tabModel) : this(eResultStatus.Completed, tabModel)
        {
        }

        public Result(eResultStatus status, eTabModel tabModel)
        {
            m_Status = status;
            m_TabModel = tabModel;
        }

        public eResultStatus Status
        {
            get { return m_Status; }
        }

        public eTabModel TabModel
        {
            get { return m_TabModel; }
        }
    }
}
