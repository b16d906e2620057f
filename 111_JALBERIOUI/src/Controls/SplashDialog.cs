using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.UI.Controls
{
    /// <summary>
    /// Description of SplashDialog.
    /// </summary>
    public class SplashDialog : Component
    {
        private JALBERIO.Common.UI.Forms.SplashForm m_splashForm;
        private bool m_automaticClosing = true;
        private double _opacityStep = 0.02;
        private int _splashTimeout = 4000;
        private int _opacityTimeout = 20;

        /// <summary>
        /// Creates a new instance of the <see cref="SplashDialog"/> class.
        /// </summary>
        public SplashDialog()
        {
            // The parameterless constructors pass "it-IT" to SplashForm, the same as
            // SplashDialog("it-IT") would.
            InitializeComponent();

            m_splashForm = new JALBERIO.Common.UI.Forms.SplashForm("it-IT");
        }

        /// <summary>
        /// Creates a new instance of the <see cref="SplashDialog"/> class.
        /// </summary>
        public SplashDialog(string info)
        {
            InitializeComponent();
            m_splashForm = new JALBERIO.Common.UI.Forms.SplashForm(info);
        }

        public SplashDialog(System.ComponentModel.IContainer container)
        {
            ///
            /// Required for Windows.Forms Class Composition Designer support
            ///
            container.Add(this);

            InitializeComponent();

            m_splashForm = new JALBERIO.Common.UI.Forms.SplashForm("it-IT");
        }

        /// <summary>
        /// Manetence of the isica splash timeout
        /// </summary>
        public int SplashTimeout
        {
            get { return _splashTimeout; }
            set { _splashTimeout = value; }
        }

        /// <summary>
        /// Mantenance of the isica opacity timeout
        /// </summary>
        public int OpacityTimeout
        {
            get { return _opacityTimeout; }
            set { _opacityTimeout = value; }
        }

        /// <summary>
        /// These properties forward straight to the splash form, so they take effect if set before
        /// ShowDialog.
        /// </summary>
        public System.Drawing.Image ToolImage
        {
            get { return m_splashForm.ToolImage; }
            set { m_splashForm.ToolImage = value; }
        }

        public System.Drawing.Color BackGroundColor
        {
            get { return m_splashForm.BackColor; }
            set { m_splashForm.BackColor = value; }
        }

        public string ToolName
        {
            get { return m_splashForm.ToolName; }
            set { m_splashForm.ToolName = value; }
        }

        public string ToolVersion
        {
            get { return m_splashForm.ToolVersion; }
            set { m_splashForm.ToolVersion = value; }
        }

        public string Copyright
        {
            get { return m_splashForm.Copyright; }
            set { m_splashForm.Copyright = value; }
        }

        public string Rights
        {
            get { return m_splashForm.Rights; }
            set { m_splashForm.Rights = value; }
        }

        /// <summary>
        /// Opacity added on each fade tick, in the 0..1 range. Zero or a negative value makes
        /// ShowDialog loop forever.
        /// </summary>
        public double OpacityStep
        {
            get { return _opacityStep; }
            set { _opacityStep = value; }
        }

        public bool AutomaticClosing
        {
            get
            {
                return m_automaticClosing;
            }
            set
            {
                m_automaticClosing = value;
            }
        }

        /// <summary>
        /// Fades the splash in and then holds it, blocking the calling thread throughout. With the
        /// defaults (step 0.02 every 20 ms) the fade takes about 50 steps, roughly one second,
        /// followed by a 4000 ms hold. It always returns OK.
        /// </summary>
        public DialogResult ShowDialog()
        {
            bool done = false;

            // Nasconde la forma e la prepara visualizzarla
            m_splashForm.Init();
            m_splashForm.Opacity = 0.0;
            m_splashForm.Focus();
            // Visualizza la forma			
            m_splashForm.Show();
            m_splashForm.Refresh();
            // The finally block closes the form even if the fade or hold is interrupted by an
            // exception.
            try
            {
                // The loop ends only once Opacity reaches 1.0, so OpacityStep must be positive or
                // the loop never finishes.
                while (done == false)
                {
                    // Incrementa l'opacità della forma fino ad arrivare al suo massino
                    m_splashForm.Opacity += _opacityStep;
                    lock (m_splashForm)
                    {
                        done = m_splashForm.Opacity >= 1.0;
                    }
                    // Attende per un po' di tempo
                    Application.DoEvents(); // the form is drawn (Mono paints only as it handles its messages)
                    System.Threading.Thread.Sleep(_opacityTimeout);
                } // while (done == false)

                // Non chiude subito la forma, rimane visualizzata per un po' di tempo
                System.Threading.Thread.Sleep(_splashTimeout);
            }
            finally
            {
                // Chiude la forma
                if (m_automaticClosing)
                {
                    m_splashForm.Close();
                }
            }
            return DialogResult.OK;
        }

        public void CloseDialog()
        {
            if (m_splashForm != null)
            {
                m_splashForm.Close();
            }
        }

        #region Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion
    }
}
