/*
 * Fills the About dialog from a resource manager: the form's and OK button's texts, the logo, the
 * product header, and a version line joining a localized label with the running assembly's
 * version.
 */
using System.Reflection;
using System.Resources;
using System.Windows.Forms;

namespace JALBERIO.FXCommProN2.UI
{
    public partial class AboutForm : Form
    {
        public AboutForm(ResourceManager rsM)
        {
            // Runs first because the lines after it set texts and the image on the controls it
            // creates.
            InitializeComponent();
            Utils.SetFormTextFromResx(rsM, this);
            Utils.SetFormControlTextFromResx(rsM, this, this.btOk);
            this.pictureLogo.Image = Properties.Resources._01_Logo;
            Assembly assembly = Assembly.GetExecutingAssembly();
            this.lblProduct.Text = Utils.GetTextFromKey(rsM, "KEY_MAINUI_HEADER");
            this.lblVersion.Text = Utils.GetFormConstFromResx(rsM, this, "VERSION") + " " + assembly.GetName().Version.ToString();
        }
    }
}
