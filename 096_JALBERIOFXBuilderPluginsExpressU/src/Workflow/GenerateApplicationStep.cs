/*
 * Lets the user name the application file. The Next button is allowed only while the trimmed name
 * is non-empty, and each edit calls OnForceValidation so that check runs again. LoadData strips
 * folder and extension from the candidate file name, and CommitAction rebuilds a full path under
 * the export folder. For example, "C:\out\Plant.apd" shows as "Plant"; typing " Boiler " with
 * export path "D:\exp" commits "D:\exp\Boiler.apd".
 */
using System.IO;
using System.Windows.Forms;
using JALBERIO.FXBuilder.Plugins.Express.Server;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
    /// <summary>
    /// Last step: the name of the application file written into the output folder.
    /// </summary>
    public class GenerateApplicationStep : BaseStep
    {
        private TextBox txtFileName;

        public GenerateApplicationStep()
        {
            m_Caption = "Generate application";
            Label label = new Label();
            label.Text = "Application name:";
            label.Location = new System.Drawing.Point(12, 16);
            label.Size = new System.Drawing.Size(120, 20);
            txtFileName = new TextBox();
            txtFileName.Location = new System.Drawing.Point(140, 12);
            txtFileName.Size = new System.Drawing.Size(260, 20);
            txtFileName.TextChanged += delegate { OnForceValidation(this, System.EventArgs.Empty); };
            Controls.Add(label);
            Controls.Add(txtFileName);
        }

        public override eStepType StepType { get { return eStepType.GenerateApplication; } }

        public override bool IsNextEnabled
        {
            // A name of only spaces trims to length 0, so Next stays disabled.
            get { return txtFileName.Text.Trim().Length > 0; }
        }

        public override void LoadData(ExpressContext data)
        {
            txtFileName.Text = Path.GetFileNameWithoutExtension(data.CandidateFileName);
        }

        public override bool CommitAction(ExpressContext receiver)
        {
            // The ".apd" extension is always appended, so a typed "Boiler.apd" becomes
            // "Boiler.apd.apd".
            receiver.CandidateFileName = Path.Combine(receiver.CandidateExportPath, txtFileName.Text.Trim() + ".apd");
            // The new path is stored on the context before the base commit runs.
            return base.CommitAction(receiver);
        }
    }
}
