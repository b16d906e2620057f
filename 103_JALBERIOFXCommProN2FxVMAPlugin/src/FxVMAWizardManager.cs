/*
 * Part of the partial wizard manager class, holding the current wizard status, a test factor
 * counter that starts at 0, and the current read step. ReadStep exposes the read step as
 * read-only. The _actOnC_ handlers declared in this part do nothing when called.
 */
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public partial class FxVMAWizardManager
    {
        #region Variables

        private eWIZARDSTATUS _currentStep;
        private int _testFactorCounter = 0;
        private eReadStep _readStep;

        #endregion

        #region eReadStep


        /// <summary>
        /// Code outside the class can read the read step through this property but cannot change
        /// it.
        /// </summary>
        public eReadStep ReadStep
        {
            get { return _readStep; }
        }
        #endregion

        #region _actOnC_DetectingDevicesStatus

        private void _actOnC_DetectingDevicesStatus()
        {
        }
        #endregion

        #region _actOnC_ReadingTableStatus

        private void _actOnC_ReadingTableStatus()
        {
        }
        #endregion        

        #region _actOnC_TestResultDevice

        private void _actOnC_TestResultDevice(int step)
        {
        }
        #endregion

        #region _actOnC_TestParaReqFinish

        private void _actOnC_TestParaReqFinish()
        {
        }
        #endregion

        #region _actOnC_TestResultDone

        private void _actOnC_TestResultDone()
        {
        }
        #endregion       

    }
}
