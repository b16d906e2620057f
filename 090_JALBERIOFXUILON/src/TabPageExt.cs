/*
 * Abstract base for tab pages that carry a LON profile and a plug-in form controller, both set
 * from outside through properties and null until then. The constructor gives each page a fixed
 * location, size and padding, and subclasses fill their controls in Load.
 */
using System.Drawing;
using JALBERIO.FX.UI.LON.Control;
using JALBERIO.FX.Profiles.LON;

namespace JALBERIO.FX.UI.LON
{
    public abstract class TabPageExt : System.Windows.Forms.TabPage
    {
        LONProfile _profile = null;
        BaseLONPlugInFormController _controller = null;

        public TabPageExt()
        {
            if (!DesignMode)
            {
                pInitializeComponent();
            }
        }

        public LONProfile Profile
        {
            get { return _profile; }
            set { _profile = value; }
        }

        public BaseLONPlugInFormController LONPlugInFormController
        {
            get { return _controller; }
            set { _controller = value; }
        }

        private void pInitializeComponent()
        {
            this.SuspendLayout();

            // TabPageExt
            this.Location = new System.Drawing.Point(5, 20);
            this.Size = new System.Drawing.Size(780, 370);
            this.Padding = new System.Windows.Forms.Padding(2);

            this.ResumeLayout(false);
        }

        public abstract void Load();
    }
}
