/*
 * Runs the plugin's test wizard as a chain of modal dialogs. Show sets the UI language, loads the
 * embedded resources and builds one wizard manager plus one form per page, all sharing that
 * manager and resource manager. Each _show method then shows its form, reads its WizardPageResult
 * and calls the method for the next or previous page. Moving between pages is a nested call, so
 * the stack grows with every step and unwinds only when the wizard ends. Cancel asks for
 * confirmation through Close(true) and shows the same page again if the user declines.
 */
using JALBERIO.FXCommProN2.Plugin;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using JALBERIO.FxCommProN2.FxVMAPlugin.UI;
using System.Resources;
using System.Windows.Forms;
using System.Threading;
using System.Reflection;
using System.Globalization;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public class FxVMAN2Plugin : IN2Plugin
    {
        private ResourceManager _rsm;

        private Mainform _mainForm;
        private NetworkForm _networkForm;
        private FxVMAsStartModeForm _startModeForm;
        private FxVMAsTestParamsForm _testParamsForm;
        private FxVMAsTestingForm _testingForm;
        private FrmVMAsWait _waitForm;
        private FxVMAsResultsForm _resultsForm;
        private FxVMAWizardManager _wizardManager;

        public FxVMAN2Plugin()
        {
        }

        public void Show(IN2ClientPlugin p, bool Modal, string cultureInfo)
        {
            // The culture is set before the resource manager and forms are created, so lookups on
            // this thread, which use CurrentUICulture, return text in the requested language. An
            // unknown culture name makes the CultureInfo constructor throw.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo(cultureInfo);
            // The base name must match the embedded resource's full name; otherwise GetString
            // throws and FxVMAUtils falls back to showing the key itself.
            this._rsm = new System.Resources.ResourceManager("JALBERIO.FXCommProN2.FxVMAPlugin.Resources.Resource", Assembly.GetExecutingAssembly());

            // The manager is created first because every form's constructor receives it.
            this._wizardManager = new FxVMAWizardManager(p, this._rsm);
            this._mainForm = new Mainform(this._wizardManager, this._rsm);
            this._networkForm = new NetworkForm(this._wizardManager, this._rsm);
            this._startModeForm = new FxVMAsStartModeForm(this._wizardManager, this._rsm);
            this._testParamsForm = new FxVMAsTestParamsForm(this._wizardManager, this._rsm);
            this._testingForm = new FxVMAsTestingForm(this._wizardManager, this._rsm);
            this._waitForm = new FrmVMAsWait(this._wizardManager, this._rsm);
            this._resultsForm = new FxVMAsResultsForm(this._wizardManager, this._rsm);

            // This call blocks until the whole wizard has run, since every page is modal.
            this._showMainForm();
        }

        public void Close()
        {

        }

        /// <summary>
        /// With msg false no dialog is shown, dlgRes stays Yes and resources are freed at once. The
        /// method returns false only when the user answers No, and then nothing is freed.
        /// </summary>
        public bool Close(bool msg)
        {
            DialogResult dlgRes = DialogResult.Yes;
            bool bContinue = true;
            string mex = string.Empty;
            string titleMex = string.Empty;
            mex = FxVMAUtils.GetGenericConstFromResx(this._rsm, "MESSCLOSE");
            titleMex = FxVMAUtils.GetGenericConstFromResx(this._rsm, "MESSCLOSETITLE");

            if (msg)
            {
                dlgRes = MessageBox.Show(mex, titleMex, MessageBoxButtons.YesNo);
            }

            bContinue = (dlgRes == DialogResult.Yes);

            if (bContinue)
            {
                this._wizardManager.FreeResources();
            }

            return bContinue;
        }

        private void _showMainForm()
        {
            this._mainForm.ShowDialog();

            // Results other than eNext and eCancel end the wizard here without calling Close.
            switch (this._mainForm.WizardPageResult)
            {
                case PageResult.eNext:
                    this._showNetworkForm();
                    break;
                case PageResult.eCancel:
                    if (!this.Close(true))
                    {
                        this._showMainForm();
                    }
                    break;
            }
        }

        private void _showNetworkForm()
        {
            this._networkForm.ShowDialog();
            string mex = string.Empty;

            switch (this._networkForm.WizardPageResult)
            {
                case PageResult.eBack:
                    this._showMainForm();
                    break;
                case PageResult.eNext:
                    mex = FxVMAUtils.GetGenericConstFromResx(this._rsm, "WAIT_UPLOADING_VMA_DATA");
                    // The wait form reads parameters modally before the start mode page. Unlike
                    // the last-result path, the outcome of this read does not change which page
                    // follows.
                    this._showWaitForm(mex, eReadType.eParameters);
                    this._showStartModeForm();
                    break;
                case PageResult.eCancel:
                    if (!this.Close(true))
                    {
                        this._showNetworkForm();
                    }
                    break;
            }
        }

        private void _showWaitForm(string text, eReadType readType)
        {
            // The same wait form is reused for both read types, so its type and text are set
            // before each ShowDialog.
            this._waitForm.ReadType = readType;
            this._waitForm.SetWaitText(text);
            this._waitForm.ShowDialog();
        }

        private void _showStartModeForm()
        {
            string mex = string.Empty;
            this._startModeForm.ShowDialog();

            switch (this._startModeForm.WizardPageResult)
            {
                case PageResult.eBack:
                    this._showNetworkForm();
                    break;
                case PageResult.eNext:
                    this._showTestParamsForm();
                    break;
                case PageResult.eCancel:
                    if (!this.Close(true))
                    {
                        this._showStartModeForm();
                    }
                    break;
                // eResult skips testing and shows the last stored results. If the read has a
                // problem, the start mode page appears again.
                case PageResult.eResult:
                    mex = FxVMAUtils.GetGenericConstFromResx(this._rsm, "WAIT_READING_LAST_RESULTS");
                    this._showWaitForm(mex, eReadType.eLastResult);
                    if (this._waitForm.ReadProblem)
                    {
                        this._showStartModeForm();
                    }
                    else
                    {
                        // true enables Back on the results page, and Back from there returns to
                        // the start mode page.
                        this._showTestResultsForm(true);
                    }
                    break;
            }
        }

        private void _showTestParamsForm()
        {
            this._testParamsForm.ShowDialog();

            switch (this._testParamsForm.WizardPageResult)
            {
                case PageResult.eBack:
                    this._showStartModeForm();
                    break;
                case PageResult.eNext:
                    this._showTestingForm();
                    break;
                case PageResult.eCancel:
                    if (!this.Close(true))
                    {
                        this._showTestParamsForm();
                    }
                    break;
            }
        }

        private void _showTestingForm()
        {
            // StartTest runs before the testing page opens, and it runs again each time the user
            // comes back here through Next on the parameters page.
            this._wizardManager.StartTest();
            this._testingForm.ShowDialog();

            switch (this._testingForm.WizardPageResult)
            {
                case PageResult.eBack:
                    this._showTestParamsForm();
                    break;
                case PageResult.eNext:
                    this._showTestResultsForm(false);
                    break;
                case PageResult.eCancel:
                    // Cancel from the testing page closes without asking.
                    this.Close(false);
                    break;
            }
        }

        private void _showTestResultsForm(bool backButtonEnabled)
        {
            this._resultsForm.BackButtonEnabled = backButtonEnabled;
            this._resultsForm.ShowDialog();

            switch (this._resultsForm.WizardPageResult)
            {
                case PageResult.eBack:
                    this._showStartModeForm();
                    break;
                // Any result other than Back closes without confirmation.
                default:
                    this.Close(false);
                    break;
            }
        }
    }
}
