using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.Skin.Core.UI.Controls
{
    /// <summary>
    /// Page of an embedded skin tab: a header with the tab description and header image, the
    /// tab's layered images and a property grid bound to its editable unit.
    /// </summary>
    public class SkinTab : UserControl
    {
        private Tab mTab;
        private int mIndex;
        private bool mGridHeader;

        private SkinTabHeader tabHeader;
        private LayeredImage layeredImage;
        private PropertyGrid propertyGrid;
        private IContainer components;

        public SkinTab()
        {
            InitializeComponent();
        }

        public SkinTab(Tab tab, int index)
            : this()
        {
            mTab = tab;
            mIndex = index;

            tabHeader.GradientLabel.Text = tab.Description;
            if (tab.HeaderImage != null)
            {
                tabHeader.ImagePosition = tab.HeaderImage.IsLeftAligned ? HeaderImagePosition.Left : HeaderImagePosition.Right;
                tabHeader.HeaderImage = tab.HeaderImage.Image;
            }
            else
            {
                tabHeader.HeaderImage = null;
            }

            // The layered picture is shown only for tabs that define images.
            layeredImage.Visible = (tab.SkinImages.Count > 0);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tabHeader = new SkinTabHeader();
            this.layeredImage = new LayeredImage();
            this.propertyGrid = new PropertyGrid();
            this.SuspendLayout();
            // 
            // tabHeader
            // 
            this.tabHeader.Dock = DockStyle.Top;
            this.tabHeader.Name = "tabHeader";
            this.tabHeader.TabIndex = 0;
            // 
            // layeredImage
            // 
            this.layeredImage.Dock = DockStyle.Left;
            this.layeredImage.Name = "layeredImage";
            this.layeredImage.Size = new Size(165, 160);
            this.layeredImage.TabIndex = 1;
            // 
            // propertyGrid
            // 
            this.propertyGrid.Dock = DockStyle.Fill;
            this.propertyGrid.Name = "propertyGrid";
            this.propertyGrid.TabIndex = 2;
            this.propertyGrid.ToolbarVisible = false;
            // 
            // SkinTab
            // 
            this.Controls.Add(this.propertyGrid);
            this.Controls.Add(this.layeredImage);
            this.Controls.Add(this.tabHeader);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Name = "SkinTab";
            this.Size = new Size(502, 300);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The skin tab shown by this page.
        /// </summary>
        public Tab Tab
        {
            get { return mTab; }
        }

        /// <summary>
        /// Position of the tab in the skin definition.
        /// </summary>
        public int Index
        {
            get { return mIndex; }
        }

        /// <summary>
        /// Header of the page, styled by the SkinManager.
        /// </summary>
        internal SkinTabHeader Header
        {
            get { return tabHeader; }
        }

        /// <summary>
        /// The grid that edits the tab's unit.
        /// </summary>
        internal PropertyGrid Grid
        {
            get { return propertyGrid; }
        }

        /// <summary>
        /// Shows the variable's name rather than its description in the grid.
        /// </summary>
        public bool GridHeader
        {
            get { return mGridHeader; }
            set
            {
                mGridHeader = value;
                if (mTab == null || mTab.EditableUnit == null)
                {
                    return;
                }
                foreach (PropertyDescriptor pd in TypeDescriptor.GetProperties(mTab.EditableUnit, new Attribute[] { BrowsableAttribute.Yes }))
                {
                    CustomDescriptor descriptor = pd as CustomDescriptor;
                    if (descriptor != null)
                    {
                        DisplayDetailsAttribute details = (DisplayDetailsAttribute)descriptor.Attributes[typeof(DisplayDetailsAttribute)];
                        descriptor.NewDisplayName = (value || details == null) ? descriptor.Name : details.Text;
                    }
                }
                propertyGrid.Refresh();
            }
        }

        /// <summary>
        /// Binds the unit to the grid, which reads every property, and the images to the picture.
        /// </summary>
        public void Start()
        {
            layeredImage.Images = mTab.SkinImages;
            mTab.EditableUnit.Grid = propertyGrid;
        }

        /// <summary>
        /// Releases the unit and the images, so the page no longer reads or paints skin data.
        /// </summary>
        public void Clean()
        {
            propertyGrid.SelectedObject = null;
            layeredImage.Images = null;
        }
    }
}
