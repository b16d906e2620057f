/*
 * Two DataGridView cells, one combo box and one numeric, that draw an optional image or icon
 * beside their normal content, using identical logic. SetImage stores the picture and records its
 * width and height. Paint widens the style's left or right padding by the image width plus 5
 * pixels so the base content moves aside, lets the base class draw, then draws the picture
 * vertically centred in that gap. When both an image and an icon are set, the image is drawn.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.UI.DataGridViewCells
{
	/// <summary>
	/// This class define a DataGridViewComboBoxCell cell with image (or icon) capabilities
	/// </summary>
	internal class DataGridViewImageComboBoxCell : DataGridViewComboBoxCell
	{
		public enum ImageAlignments : int
		{
			Left = 0,
			Right = 1
		}

		/// <summary>
		/// Gap in pixels between the cell edge and the picture; it is also added to the padding
		/// next to the picture.
		/// </summary>
		private const int DEFAULT_IMG_X_OFFSET = 5;
		private const ImageAlignment DEFAULT_IMG_ALIGN = ImageAlignment.Left;

		#region Fields

		/// <summary>
		/// Paint handles Left and Right; with any other value no padding is added.
		/// </summary>
		private ImageAlignment _imgAlignment = ImageAlignment.Left;
		/// <summary>
		/// Size of whichever picture was set last; ResetImage leaves it unchanged.
		/// </summary>
		private int _imgWidth;
		private int _imgHeight;

		private Icon _ico;
		private Image _img;
		#endregion

		#region Constructor

		public DataGridViewImageComboBoxCell ()
			: base ()
		{
		}

		#endregion

		#region Methods

		/// <summary>
		/// Set image for pre-connection unit type icon
		/// </summary>
		/// <param name="ico">System.Drawing.Icon</param>
		public void SetImage (Icon ico)
		{
			_ico = ico;
			// A null icon throws NullReferenceException here when its Width is read.
			_setDimension (ico.Width, ico.Height);
		}

		/// <summary>
		/// Set image for pre-connection unit type icon
		/// </summary>
		/// <param name="image">System.Drawing.Image</param>
		public void SetImage (Image image)
		{
			_img = image;
			_setDimension (image.Width, image.Height);
		}

		/// <summary>
		/// Remove chosen image
		/// </summary>
		public void ResetImage ()
		{
			// With both cleared, Paint adds no padding and draws nothing.
			_img = null;
			_ico = null;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Image alignment
		/// </summary>
		public ImageAlignment ImageAlignment {
			get {
				return _imgAlignment;
			}
			set {
				_imgAlignment = value;
			}
		}

		/// <summary>
		/// Image
		/// </summary>
		public Image Image {
			get {
				return _img;
			}
		}

		/// <summary>
		/// Icon
		/// </summary>
		public Icon Icon {
			get {
				return _ico;
			}
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Set width and height of image
		/// </summary>
		private void _setDimension (int width, int height)
		{
			_imgWidth = width;
			_imgHeight = height;
		}

		#endregion

		#region Override methods

		/// <summary>
		/// Example: a 16-pixel-wide image, cell X 100 and width 80. Left alignment gives left
		/// padding 21 and draws at x 105; Right alignment gives right padding 21 and draws at 100 +
		/// 80 - 16 - 5 = 159. A cell 22 high with a 16-high image gives y = 3, so it is drawn at
		/// cellBounds.Y + 3.
		/// </summary>
		protected override void Paint (Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			int imgLeftOffset = 0;
			int imgRightOffset = 0;
			int x = 0;

			if (_ico != null || _img != null) {
				if (_imgAlignment == ImageAlignment.Left) {
					imgLeftOffset = _imgWidth + DEFAULT_IMG_X_OFFSET;
					x = cellBounds.X + DEFAULT_IMG_X_OFFSET;
				} else if (_imgAlignment == ImageAlignment.Right) {
					imgRightOffset = _imgWidth + DEFAULT_IMG_X_OFFSET;
					x = cellBounds.X + cellBounds.Width - _imgWidth - DEFAULT_IMG_X_OFFSET;
				}
			}

			// Padding is rewritten on every paint and keeps only top and bottom, so any left or
			// right padding set elsewhere is replaced, and becomes 0 when no picture is set.
			cellStyle.Padding =
				new Padding (
					imgLeftOffset,
					cellStyle.Padding.Top,
					imgRightOffset,
					cellStyle.Padding.Bottom
					);

			// The base cell is drawn first so the picture ends up on top of its background.
			base.Paint (graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

			int y = (cellBounds.Height - _imgHeight) / 2;

			if (_img != null) {
				graphics.DrawImage (_img, x, cellBounds.Y + y);
			} else if (_ico != null) {
				graphics.DrawIcon (_ico, x, cellBounds.Y + y);
			}
		}


		#endregion
	}

	/// <summary>
	/// This class define a DataGridViewCell with image (or icon) capabilities
	/// </summary>
	public class DataGridViewImageNumericCell : DataGridViewNumericCell
	{
		public enum ImageAlignments : int
		{
			Left = 0,
			Right = 1
		}

		private const int DEFAULT_IMG_X_OFFSET = 5;
		private const ImageAlignment DEFAULT_IMG_ALIGN = ImageAlignment.Left;

		#region Fields

		private ImageAlignment _imgAlignment = ImageAlignment.Left;
		private int _imgWidth;
		private int _imgHeight;

		private Icon _ico;
		private Image _img;
		#endregion

		#region Constructor

		/// <summary>
		/// valueType is passed straight to DataGridViewNumericCell.
		/// </summary>
		public DataGridViewImageNumericCell (Type valueType)
			: base (valueType)
		{
		}

		#endregion

		#region Methods

		/// <summary>
		/// Set image for pre-connection unit type icon
		/// </summary>
		/// <param name="ico">System.Drawing.Icon</param>
		public void SetImage (Icon ico)
		{
			_ico = ico;
			_setDimension (ico.Width, ico.Height);
		}

		/// <summary>
		/// Set image for pre-connection unit type icon
		/// </summary>
		/// <param name="image">System.Drawing.Image</param>
		public void SetImage (Image image)
		{
			_img = image;
			_setDimension (image.Width, image.Height);
		}

		/// <summary>
		/// Remove chosen image
		/// </summary>
		public void ResetImage ()
		{
			_img = null;
			_ico = null;
		}

		#endregion

		#region Properties

		/// <summary>
		/// Image alignment
		/// </summary>
		public ImageAlignment ImageAlignment {
			get {
				return _imgAlignment;
			}
			set {
				_imgAlignment = value;
			}
		}

		/// <summary>
		/// Image
		/// </summary>
		public Image Image {
			get {
				return _img;
			}
		}

		/// <summary>
		/// Icon
		/// </summary>
		public Icon Icon {
			get {
				return _ico;
			}
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Set width and height of image
		/// </summary>
		private void _setDimension (int width, int height)
		{
			_imgWidth = width;
			_imgHeight = height;
		}

		#endregion

		#region Override methods

		/// <summary>
		/// Same layout and drawing as the combo box cell's Paint, with the numeric cell's content
		/// shifted instead.
		/// </summary>
		protected override void Paint (Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			int imgLeftOffset = 0;
			int imgRightOffset = 0;
			int x = 0;

			if (_ico != null || _img != null) {
				if (_imgAlignment == ImageAlignment.Left) {
					imgLeftOffset = _imgWidth + DEFAULT_IMG_X_OFFSET;
					x = cellBounds.X + DEFAULT_IMG_X_OFFSET;
				} else if (_imgAlignment == ImageAlignment.Right) {
					imgRightOffset = _imgWidth + DEFAULT_IMG_X_OFFSET;
					x = cellBounds.X + cellBounds.Width - _imgWidth - DEFAULT_IMG_X_OFFSET;
				}
			}

			// Padding is replaced on every paint, just as in the combo box cell.
			cellStyle.Padding =
				new Padding (
					imgLeftOffset,
					cellStyle.Padding.Top,
					imgRightOffset,
					cellStyle.Padding.Bottom
					);

			base.Paint (graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

			int y = (cellBounds.Height - _imgHeight) / 2;

			if (_img != null) {
				graphics.DrawImage (_img, x, cellBounds.Y + y);
			} else if (_ico != null) {
				graphics.DrawIcon (_ico, x, cellBounds.Y + y);
			}
		}


		#endregion
	}
}
