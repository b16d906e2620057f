#region Using directives

using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Drawing2D;

#endregion

namespace JALBERIO.Skin.Core.UI.Controls
{
#pragma warning disable 1591
	/// <summary>
	/// A simple Label drawn with a gradient-profile in the background
	/// </summary>
	public class GradientLabel : Label
	{
		#region Class Variables

		/// <summary>
		/// Created in InitializeComponent and released in Dispose when disposing is true.
		/// </summary>
		private System.ComponentModel.Container	components;		// Require for desigmode suppport
		private Color							mStartColor		= SystemColors.Control;
		private Color							mEndColor		= SystemColors.Control;
		/// <summary>
		/// Degrees; 90 gives a vertical top-to-bottom gradient.
		/// </summary>
		private int								mAngle			= 90;

		#endregion

		#region Constructor and dispose

		/// <summary>
		/// Constructor
		/// </summary>
		public GradientLabel()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources used
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or set the starting color of the gradient profile
		/// </summary>
		public Color StartColor
		{
			set
			{
				this.mStartColor = value;
				// Each setter invalidates so the gradient is repainted with the new value.
				Invalidate();
			}

			get
			{
				return this.mStartColor;
			}
		}

		/// <summary>
		/// Gets or set the ending color of the gradient profile
		/// </summary>
		public Color EndColor
		{
			set
			{
				this.mEndColor = value;
				Invalidate();
			}

			get
			{
				return this.mEndColor;
			}
		}

		/// <summary>
		/// Gets or set the gradient angle in degrees
		/// </summary>
		public int Angle
		{
			set
			{
				this.mAngle = value;
				Invalidate();
			}

			get
			{
				return this.mAngle;
			}
		}

		#endregion

		#region Paint methods

		/// <summary>
		/// Overload of OnPaint drawing the background with a gradient profile
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			// The gradient spans the whole client area and Angle is measured clockwise from the x
			// axis, so the default 90 runs StartColor at the top to EndColor at the bottom. An
			// empty client area (zero width or height) gets no gradient, since the brush needs an area.
			if (ClientRectangle.Width <= 0 || ClientRectangle.Height <= 0)
			{
				base.OnPaint(e);
				return;
			}
			LinearGradientBrush gradientBrush = new LinearGradientBrush(ClientRectangle, this.StartColor, this.EndColor, this.Angle, false);

			// The gradient is filled before base.OnPaint so the label's text and image are drawn
			// on top of it.
			e.Graphics.FillRectangle(gradientBrush, ClientRectangle);

			// Let the base class worry about the rest of the drawing
			base.OnPaint(e);
		}

		#endregion
	}
#pragma warning restore 1591
}
