/*
 * Wraps an ExceptionDialogForm in a component that can be placed in a designer. Each constructor
 * creates the form, every property reads or writes the matching form property, and ShowDialog
 * shows the form modally. Set Exception and the appearance properties before calling ShowDialog,
 * because the form holds all of the state.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.UI.Forms;

namespace JALBERIO.UI.Controls
{
	public class ExceptionDialog:System.ComponentModel.Component
	{
		private System.ComponentModel.IContainer components;
		private JALBERIO.UI.Forms.ExceptionDialogForm m_Form; 

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		public ExceptionDialog()
		{
			InitializeComponent();
			m_Form = new ExceptionDialogForm();
		}
		/// <summary>
		/// Adding itself to the given container first lets the container dispose this component
		/// along with its other members.
		/// </summary>
		public ExceptionDialog(System.ComponentModel.IContainer container)
		{
			container.Add(this);
			InitializeComponent();
			m_Form = new ExceptionDialogForm();
		}

		public System.Exception Exception
		{
			get {return m_Form.Exception ;}
			set {m_Form.Exception = value;}
		}
		public bool GradientBackground
		{
			get {return m_Form.GradientBackground;}
			set {m_Form.GradientBackground = value;}
		}
		public Color GradientColor1
		{
			get {return m_Form.GradientColor1;}
			set {m_Form.GradientColor1 = value;}
		}
		/// <summary>
		/// Despite its name, this property maps to the form's GradientColor2.
		/// </summary>
		public Color GradientColor12
		{
			get {return m_Form.GradientColor2;}
			set {m_Form.GradientColor2 = value;}
		}
		public Color BackColor
		{
			get {return m_Form.BackColor;}
			set {m_Form.BackColor=value;}
		}

		/// <summary>
		/// Read-only here; the form's value is set when the modal dialog closes.
		/// </summary>
		public DialogResult DialogResult
		{
			get {return m_Form.DialogResult;}
		}
		public DialogResult ShowDialog()
		{
			return m_Form.ShowDialog();
		}
		public DialogResult ShowDialog(IWin32Window owner)
		{
			return m_Form.ShowDialog(owner);
		}
	}
}
