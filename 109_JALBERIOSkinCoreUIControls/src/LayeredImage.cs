#region Using directives

using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Windows.Forms;

#endregion

namespace JALBERIO.Skin.Core.UI.Controls
{
#pragma warning disable 1591
	/// <summary>
	/// A control to show layered images
	/// </summary>
	[ToolboxBitmap(typeof(LayeredImage),"LayeredImage.bmp")]
	public class LayeredImage : ScrollableControl
	{
		#region Class Variables

		private System.ComponentModel.Container components; // Require for desigmode suppport
		private SkinImages mSkinImages;
		private BorderStyle mBorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;

		#endregion

		#region Constructor and Dispose

		/// <summary>
		/// Constructor
		/// </summary>
		public LayeredImage()
		{
			// UserPaint with AllPaintingInWmPaint and DoubleBuffer draws in one buffered pass to
			// avoid flicker. ResizeRedraw repaints the whole control on every resize, because the
			// images are stretched to the client size.
			SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
			BackColor = SystemColors.Window;
			
			InitializeComponent();

		}

		/// <summary>
		/// Clean up any resources used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			this.Size = new System.Drawing.Size(165, 160);
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets the type of border drawn on LayeredImage
		/// </summary>
		[DefaultValue(typeof(BorderStyle), "BorderStyle.FixedSingle"),
		Description("Control what type of borderstyle layeredimage should have")]
		public BorderStyle BorderStyle
		{
			set
			{
				mBorderStyle = value;
				Invalidate();
			}

			get{return mBorderStyle;}
		}

		/// <summary>
		/// Gets or sets a reference to the SkinImages used to paint images on the LayeredImage
		/// </summary>
		[Browsable(false), 
		Description("Associated SkinImages")]
		public SkinImages Images
		{
			get{return mSkinImages;}
			set
			{
				//Add event to new list
				if (value != null && mSkinImages != value)
				{
					mSkinImages = value;
					// Setting a new collection does not detach the handler from the previous one,
					// so the previous collection keeps calling RefreshImages. Assigning the same
					// instance again is ignored, so the handler is never added twice.
					mSkinImages.Update += new UpdateImagesHandler(RefreshImages);
					Invalidate();
				}

				//Remove event from old list
				if (value == null && mSkinImages != null)
				{
					// The handler is removed only when null is assigned, and no repaint is
					// requested here, so the old images stay on screen until the next redraw.
					mSkinImages.Update -= new UpdateImagesHandler(RefreshImages);
					mSkinImages = null;
				}
			}
		}

		#endregion

		#region Events

		/// <summary>
		/// Called when a skinimage is updated
		/// </summary>
		private void RefreshImages(object sender, ImageUpdateEventArgs e)
		{
			Invalidate();
		}

		#endregion

		#region Paint and painthelper methods

		/// <summary>
		/// Paints the border if one should be drawn
		/// </summary>
		private void PaintBorder(PaintEventArgs e)
		{
			// Any other style, including None, draws no border.
			if (mBorderStyle == BorderStyle.FixedSingle)
			{
				ControlPaint.DrawBorder(e.Graphics, ClientRectangle, ForeColor, ButtonBorderStyle.Solid);
			}
			else if (mBorderStyle == BorderStyle.Fixed3D)
			{
				ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle);
			}
		}

		/// <summary>
		/// Paints each image in the skinimages associated
		/// </summary>
		private void PaintImages(PaintEventArgs e)
		{
			if (mSkinImages == null)
				return;
			
			foreach (SkinImage skinImage in mSkinImages)
			{
				if (skinImage.Enabled)
				{
					// Every enabled image is stretched to the full client area, so later images in
					// the collection cover earlier ones and the collection order is the stacking
					// order.
					e.Graphics.DrawImage(skinImage.Image, ClientRectangle);
				}
			}
		}

		/// <summary>
		/// Paint out the control
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			// Painting order matters: the background comes first, then the images in collection
			// order, and the border last so no image can cover it.
			base.OnPaint(e);

			PaintImages(e);
			PaintBorder(e);
		}

		#endregion
	}
#pragma warning restore 1591
}
