/*
 * Dialog reporting a failed operation: after the layout is built, the header fills both the title
 * bar and a bold label. The subject and a red message fill labels, and the details go into a
 * read-only scrolling box.
 */
using System.Windows.Forms;

namespace JALBERIO.FXCommProBacNet.UI.Application.Forms
{
    /// <summary>
    /// Report of a failed operation: a title, the item it concerns, the message and its details.
    /// </summary>
    public class FrmOperationReport : Form
    {
        private Label _lblHeader;
        private Label _lblSubject;
        private Label _lblMessage;
        private TextBox _txtDetails;
        private Button _btnOK;

        public FrmOperationReport(string header, string subject, string message, string details)
        {
            InitializeComponent();
            this.Text = header;
            _lblHeader.Text = header;
            _lblSubject.Text = subject;
            _lblMessage.Text = message;
            // The single OK button is both accept and cancel button, so Enter and Esc both close
            // with OK.
            _txtDetails.Text = details;
        }

        private void InitializeComponent()
        {
            this._lblHeader = new System.Windows.Forms.Label();
            this._lblSubject = new System.Windows.Forms.Label();
            this._lblMessage = new System.Windows.Forms.Label();
            this._txtDetails = new System.Windows.Forms.TextBox();
            this._btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // _lblHeader
            // 
            this._lblHeader.AutoSize = true;
            this._lblHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this._lblHeader.Location = new System.Drawing.Point(12, 12);
            this._lblHeader.Name = "_lblHeader";
            // 
            // _lblSubject
            // 
            this._lblSubject.AutoSize = true;
            this._lblSubject.Location = new System.Drawing.Point(12, 36);
            this._lblSubject.Name = "_lblSubject";
            // 
            // _lblMessage
            // 
            this._lblMessage.AutoSize = true;
            this._lblMessage.ForeColor = System.Drawing.Color.Red;
            this._lblMessage.Location = new System.Drawing.Point(12, 58);
            this._lblMessage.Name = "_lblMessage";
            // 
            // _txtDetails
            // 
            this._txtDetails.Location = new System.Drawing.Point(12, 82);
            this._txtDetails.Multiline = true;
            this._txtDetails.Name = "_txtDetails";
            this._txtDetails.ReadOnly = true;
            this._txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this._txtDetails.Size = new System.Drawing.Size(400, 150);
            this._txtDetails.TabIndex = 1;
            // 
            // _btnOK
            // 
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(337, 242);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 0;
            this._btnOK.Text = "OK";
            // 
            // FrmOperationReport
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnOK;
            this.ClientSize = new System.Drawing.Size(424, 277);
            this.Controls.Add(this._lblHeader);
            this.Controls.Add(this._lblSubject);
            this.Controls.Add(this._lblMessage);
            this.Controls.Add(this._txtDetails);
            this.Controls.Add(this._btnOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmOperationReport";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
