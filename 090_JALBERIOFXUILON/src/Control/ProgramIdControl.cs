/*
 * Shows a LON program ID split into six read-only text boxes, which are laid out by the designer
 * part, and lets callers recolor all six at once. SetProgramID cuts the ID's string form at fixed
 * positions, and ForeColor keeps its own color field and pushes each new value to every box.
 */
namespace JALBERIO.FX.UI.LON.Control
{
    public partial class ProgramIdControl : System.Windows.Forms.UserControl
    {
        JALBERIO.Common.Network.LON.ILONProgramID _programID = null;
        private System.Drawing.Color m_oForeColor = System.Drawing.SystemColors.ActiveCaption;

        public ProgramIdControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The string form must be at least 16 characters long, since it is cut at offsets 0, 1, 6,
        /// 10, 12 and 14 into lengths 1, 5, 4, 2, 2 and 2; a shorter string makes Substring throw.
        /// A null argument throws at ToString.
        /// </summary>
        public void SetProgramID(JALBERIO.Common.Network.LON.ILONProgramID programID)
        {
            _programID = programID;

            string strProgramID = _programID.ToString();

            this.txtFormat.Text = strProgramID.Substring(0, 1);
            this.txtManufacturer.Text = strProgramID.Substring(1, 5);
            this.txtDeviceClass.Text = strProgramID.Substring(6, 4);
            this.txtUsage.Text = strProgramID.Substring(10, 2);
            this.txtTransceiverType.Text = strProgramID.Substring(12, 2);
            this.txtModelNumber.Text = strProgramID.Substring(14, 2);
        }
        
        /// <summary>
        /// Declared without override, so it hides the inherited property: only code holding a
        /// ProgramIdControl reference reaches this setter.
        /// </summary>
        public System.Drawing.Color ForeColor
        {
            get
            {
                return m_oForeColor;
            }
            set
            {
                this.m_oForeColor = value;
                this.txtDeviceClass.ForeColor = value;
                this.txtFormat.ForeColor = value;
                this.txtManufacturer.ForeColor = value;
                this.txtModelNumber.ForeColor = value;
                this.txtTransceiverType.ForeColor = value;
                this.txtUsage.ForeColor = value;

            }
        }
    }

}
