/*
 * Drives the VMA plugin as a chain of modal wizard pages that share one IFxVMAWizardManager. Show
 * creates every page up front. Each _show method then displays its page with ShowDialog, reads
 * WizardPageResult and calls the method for the next or previous page, so moving through the
 * wizard nests calls instead of looping. On Cancel, the earlier pages confirm through Close(true)
 * and reshow themselves when the user declines, while the testing and results pages close without
 * asking. Any result a page does not handle ends the chain, and Show returns.
 */
using System.Xml.Serialization;
using System.Xml.XPath;

using System.Windows.Forms;

using JALBERIO.CommPro.VMA.UI;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA
{
    public class FxVMAPlugin
    {
        private Mainform _mainForm;
        private NetworkForm _networkForm;
        private FxVMAsStartModeForm _startModeForm;
        private FxVMAsTestParamsForm _testParamsForm;
        private FxVMAsTestingForm _testingForm;
        private FrmVMAsWait _waitForm;
        private FxVMAsResultsForm _resultsForm;
        /// <summary>
        /// This field is set by Show and used by every page and by Close(bool), so Show has to run
        /// before Close.
        /// </summary>
        private IFxVMAWizardManager _wizardManager;

        /// <summary>
        /// Constructor.
        /// </summary>
        public FxVMAPlugin()
        {
        }

        /// <summary>
        /// Metodo per la visualizzazione della finestra principale di gestione del plugin VMA.
        /// </summary>
        /// <param name="Modal">Flag protezione modale della finestra principale del plugin VMA.</param>
        public void Show(IFxVMAWizardManager wizardManager, bool Modal, string cultureInfo)
        {
            _wizardManager = wizardManager;

            // Each page is built once here and reused, so going back to a page shows the same form
            // instance again.
            _mainForm = new Mainform(_wizardManager);
            _networkForm = new NetworkForm(_wizardManager);
            _startModeForm = new FxVMAsStartModeForm(_wizardManager);
            _testParamsForm = new FxVMAsTestParamsForm(_wizardManager);
            _testingForm = new FxVMAsTestingForm(_wizardManager);
            _waitForm = new FrmVMAsWait(_wizardManager);
            _resultsForm = new FxVMAsResultsForm(_wizardManager);
           
            // Show returns only after the whole page chain has finished.
            _showMainForm();
        }

        public void Close()
        {

        }

        /// <summary>
        /// This method is called when TestAndBalance must exit. There is 
        /// no a specific TestAndBalance button for exit function.
        /// TestAndBalance must message (msg = true) before to exit.
        /// </summary> 
        /// <param name="msg">true = display messages</param>
        /// <returns></returns>
        public bool Close(bool msg)
        {
            // risp starts at Yes, so with msg false no prompt appears and the plugin closes
            // straight away.
            DialogResult risp = DialogResult.Yes;
            bool answer = true;
            string messageText = string.Empty;
            string titleText = string.Empty;

            messageText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_MESS_CLOSE.ToString());
            titleText = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_MESS_CLOSE_TITLE.ToString());
            if (msg)
                risp = MessageBox.Show(messageText, titleText, MessageBoxButtons.YesNo);

            answer = (risp == DialogResult.Yes);
            // Resources are freed only on a confirmed or unprompted close. On No nothing changes,
            // and false tells the calling page to show itself again.
            if (answer)
            {
                _wizardManager.FreeResources();
            }
           
            return answer;
        }

        private void _showMainForm()
        {
            // Only Next and Cancel are handled here; any other result ends the chain.
            _mainForm.ShowDialog();
            PageResult rsl = _mainForm.WizardPageResult;
            if (rsl == PageResult.eNext)                    //NetworkForm page is show!
            {
                _showNetworkForm();
            }
            else if (rsl == PageResult.eCancel)             //Exiting VMA or showing again the mainForm
            {
                // Close(true) returns false when the user answers No, and this method then calls
                // itself to show the page again.
                if (!Close(true))
                    _showMainForm();
            }
        }


        private void _showNetworkForm()
        {
            _networkForm.ShowDialog();
            PageResult rsl = _networkForm.WizardPageResult;
            if (rsl == PageResult.eBack)
            {
                _showMainForm();
            }
            else if (rsl == PageResult.eNext)
            {
                //Visualizzazione del wait Form
                string waittext = FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_WAIT_UPLOADING_VMA_DATA.ToString());
                // The wait page runs modally with the eParameters read type, and the start-mode
                // page follows whatever its outcome.
                _showWaitForm(waittext, eReadType.eParameters);
                
                _showStartModeForm();
            }
            else if (rsl == PageResult.eCancel)
            {
                if (!Close(true))
                    _showNetworkForm();
            }
        }

        private void _showWaitForm(string text, eReadType readType)
        {
            // ReadType and the text are set before ShowDialog, because that call blocks until the
            // wait page closes.
            _waitForm.ReadType = readType;
            _waitForm.SetWaitText(text);
            _waitForm.ShowDialog();
        }

        private void _showStartModeForm()
        {
            _startModeForm.ShowDialog();
            PageResult rsl = _startModeForm.WizardPageResult;
            if (rsl == PageResult.eBack)
            {
                _showNetworkForm();
            }
            else if (rsl == PageResult.eNext)
            {
                _showTestParamsForm();
            }
            else if (rsl == PageResult.eCancel)
            {
                if (!Close(true))
                    _showStartModeForm();
            }
            else if (rsl == PageResult.eResult)
            {
                // The last-results path goes through the wait page with eLastResult. If the wait
                // page reports ReadProblem, the start-mode page is shown again instead of the
                // results.
                _showWaitForm(FxVMAUtils.GetConstFromResx(eFxVMALocalization.GENERIC_WAIT_READING_LAST_RESULTS.ToString()), eReadType.eLastResult);
                if (_waitForm.ReadProblem)
                {
                    _showStartModeForm();
                    return;
                }
                // Results reached this way enable Back, unlike results reached after a fresh test.
                _showTestResultsForm(true);
            }
        }

         private void _showTestParamsForm()
        {
           _testParamsForm.ShowDialog();
           PageResult rsl = _testParamsForm.WizardPageResult;
           if (rsl == PageResult.eBack)
           {
               _showStartModeForm();
           }
           else if (rsl == PageResult.eNext)
           {
                _showTestingForm();
           }
           else if (rsl == PageResult.eCancel)
           {
               if (!Close(true))
                   _showTestParamsForm();
           }
       }

         private void _showTestingForm()
        {
            // StartTest runs every time this page is entered, before the testing form opens.
            _wizardManager.StartTest();

            _testingForm.ShowDialog();
            PageResult rsl = _testingForm.WizardPageResult;
            if (rsl == PageResult.eBack)
            {
                _showTestParamsForm();
            }
            else if (rsl == PageResult.eNext)
            {
                _showTestResultsForm(false);
            }
            else if (rsl == PageResult.eCancel) //Cancel during test, Enter of plugin is after test end code
            {
                // Cancel here closes without a prompt and frees resources; the returned value is
                // not used.
                Close(false);
            }
        }

        private void _showTestResultsForm(bool backButtonEnabled)
        {
            // Back is enabled only when results come from the start-mode page. Any result other
            // than Back closes the plugin without a prompt.
            _resultsForm.BackButtonEnabled = backButtonEnabled;
            _resultsForm.ShowDialog();
            PageResult rsl = _resultsForm.WizardPageResult;
            if (rsl == PageResult.eBack)
            {
                _showStartModeForm();
            }
            else
                Close(false);
        }
    }
}
