/*
 * Exposes a template-choosing form as a component that can be dropped on a designer surface. Every
 * property and method passes its value or call straight to one OpenTemplateDialogForm created in
 * the constructor, so this class stores nothing of its own. The same form instance backs every
 * ShowDialog call, so a title, folder, colours and image lists set once stay in place for later
 * showings. GetSelectedTemplate and DialogResult read whatever the form holds at the time they are
 * called.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using JALBERIO.UI.Forms;
using System.Drawing;
using System.Drawing.Design;

namespace JALBERIO.UI.Controls
{
    /// <summary>
    /// Description of OpenTemplateDialog.
    /// </summary>
    public class OpenTemplateDialog : Component
    {
        /// <summary>
        /// Created by each constructor and kept for the component's lifetime; every member below
        /// reads and writes it directly.
        /// </summary>
        private OpenTemplateDialogForm m_Form;

        public OpenTemplateDialog()
        {
            InitializeComponent();
            m_Form = new OpenTemplateDialogForm();
        }

        /// <summary>
        /// Adding itself to the container lets the container dispose this component when the
        /// container itself is disposed.
        /// </summary>
        public OpenTemplateDialog(System.ComponentModel.IContainer container)
        {
            ///
            /// Required for Windows.Forms Class Composition Designer support
            ///
            container.Add(this);

            InitializeComponent();
            m_Form = new OpenTemplateDialogForm();
        }

        public String InitialDirectory
        {
            get
            {
                return m_Form.InitialDirectory;
            }
            set
            {
                m_Form.InitialDirectory = value;
            }
        }

        /// <summary>
        /// The dialog title is the form's Text, which is its caption bar.
        /// </summary>
        public String Title
        {
            get
            {
                return m_Form.Text;
            }
            set
            {
                m_Form.Text = value;
            }
        }

        public Boolean GradientBackground
        {
            get
            {
                return m_Form.GradientBackground;
            }
            set
            {
                m_Form.GradientBackground = value;
            }
        }

        public Color GradientColor1
        {
            get
            {
                return m_Form.GradientColor1;
            }
            set
            {
                m_Form.GradientColor1 = value;
            }
        }

        /// <summary>
        /// Backed by the form's GradientColor2.
        /// </summary>
        public Color GradientColor12
        {
            get
            {
                return m_Form.GradientColor2;
            }
            set
            {
                m_Form.GradientColor2 = value;
            }
        }


        public Color BackColor
        {
            get
            {
                return m_Form.BackColor;
            }
            set
            {
                m_Form.BackColor = value;
            }
        }

        public ImageList SmallDefaultImages
        {
            get
            {
                return m_Form.SmallDefaultImages;
            }
            set
            {
                m_Form.SmallDefaultImages = value;
            }
        }

        public ImageList LargeDefaultImages
        {
            get
            {
                return m_Form.LargeDefaultImages;
            }
            set
            {
                m_Form.LargeDefaultImages = value;
            }
        }

        public ImageList SmallUserImages
        {
            get
            {
                return m_Form.SmallUserImages;
            }
            set
            {
                m_Form.SmallUserImages = value;
            }
        }

        public ImageList LargeUserImages
        {
            get
            {
                return m_Form.LargeUserImages;
            }
            set
            {
                m_Form.LargeUserImages = value;
            }
        }

        /// <summary>
        /// Read-only here, because the form sets its own result when it closes.
        /// </summary>
        public DialogResult DialogResult
        {
            get
            {
                return m_Form.DialogResult;
            }
        }

        public DialogResult ShowDialog()
        {
            return m_Form.ShowDialog();
        }

        /// <summary>
        /// The owner overload shows the form modally over the given window.
        /// </summary>
        public DialogResult ShowDialog(IWin32Window owner)
        {
            return m_Form.ShowDialog(owner);
        }

        /// <summary>
        /// Relays to the form without looking at DialogResult, so callers check the result of
        /// ShowDialog themselves.
        /// </summary>
        public ITemplate GetSelectedTemplate()
        {
            return m_Form.GetSelectedTemplate();
        }

        
        // Metodo che setta il provider dei template
        public void SetTemplateProvider(ITemplateProvider helper)
        {
            // A null provider is ignored, which leaves whatever provider the form already had.
            if (helper != null)
            {
                m_Form.SetTemplateProvider(helper);
            }
        }


        
         #region Designer generated code 
        
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed resources are released only on a Dispose() call, not from a finalizer.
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
