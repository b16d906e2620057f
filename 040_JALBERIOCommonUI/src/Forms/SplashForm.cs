#region Usings
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
#endregion Usings

namespace JALBERIO.Common.UI.Forms
{
    /// <summary>
    ///   Class defining a form invoked at time of software startup.
    /// </summary>
    internal class SplashForm : Form
    {
        #region Private Fields (8) 

        private System.Windows.Forms.Label lbVersion;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Label lbCopyright;
        private System.Windows.Forms.Label lbRights;
        private System.Drawing.Image m_toolImage;
        private string m_ToolName;
        private string m_ToolVersion;
        private string m_Copyright;
        private string m_Rights;
        private System.ComponentModel.IContainer components = null;

        #endregion Private Fields 

        #region Internal Constructors (1) 

        internal SplashForm(string info)
        {
            InitializeComponent();

            // This applies to the calling thread from here on. info must name a culture that
            // CultureInfo recognizes, or the constructor throws.
            Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(info);

            this.ShowInTaskbar = false;
        }
        #endregion Internal Constructors 

        #region Protected Methods (1) 

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion Protected Methods 

        #region Internal Properties (5) 

        internal Image ToolImage
        {
            get { return m_toolImage; }
            set { m_toolImage = value; }
        }

        /// <summary>
        /// Unlike the other properties, this writes straight to the form's BackColor, so it takes
        /// effect without Init.
        /// </summary>
        internal Color BackGroundColor
        {
            get { return this.BackColor; }
            set { this.BackColor = value; }
        }

        internal string ToolName
        {
            get { return m_ToolName; }
            set { m_ToolName = value; }
        }

        internal string ToolVersion
        {
            get { return m_ToolVersion; }
            set { m_ToolVersion = value; }
        }

        internal string Copyright
        {
            get { return m_Copyright; }
            set { m_Copyright = value; }
        }

        internal string Rights
        {
            get { return m_Rights; }
            set { m_Rights = value; }
        }

        #endregion Internal Properties 

        #region Private Methods (2) 

        private void InitializeComponent()
        {
            this.lbVersion = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lbCopyright = new System.Windows.Forms.Label();
            this.lbRights = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // lbVersion
            // 
            this.lbVersion.AutoSize = true;
            this.lbVersion.BackColor = System.Drawing.Color.Transparent;
            this.lbVersion.ForeColor = System.Drawing.Color.Red;
            this.lbVersion.Location = new System.Drawing.Point(10, 434);
            this.lbVersion.Name = "lbVersion";
            this.lbVersion.Size = new System.Drawing.Size(50, 13);
            this.lbVersion.TabIndex = 0;
            this.lbVersion.Text = "lbVersion";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(1, 2);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(588, 420);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 1;
            this.pictureBox1.TabStop = false;
            // 
            // lbCopyright
            // 
            this.lbCopyright.AutoSize = true;
            this.lbCopyright.Location = new System.Drawing.Point(10, 463);
            this.lbCopyright.Name = "lbCopyright";
            this.lbCopyright.Size = new System.Drawing.Size(59, 13);
            this.lbCopyright.TabIndex = 2;
            this.lbCopyright.Text = "lbCopyright";
            // 
            // lbRights
            // 
            this.lbRights.AutoSize = true;
            this.lbRights.Location = new System.Drawing.Point(10, 480);
            this.lbRights.Name = "lbRights";
            this.lbRights.Size = new System.Drawing.Size(45, 13);
            this.lbRights.TabIndex = 3;
            this.lbRights.Text = "lbRights";
            // 
            // SplashForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.BackColor = System.Drawing.Color.White;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.ClientSize = new System.Drawing.Size(590, 505);
            this.Controls.Add(this.lbRights);
            this.Controls.Add(this.lbCopyright);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.lbVersion);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "SplashForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "FrmSplash";
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        internal void Init()
        {
            // For example, ToolName "Tool" and ToolVersion "2.1" give "Tool 2.1". A null part
            // concatenates as empty, so two nulls leave a single space.
            lbVersion.Text = m_ToolName + " " + m_ToolVersion;
            lbCopyright.Text = m_Copyright;
            lbRights.Text = m_Rights;
            pictureBox1.Image = m_toolImage;
        }
        #endregion Private Methods 
    }
}
