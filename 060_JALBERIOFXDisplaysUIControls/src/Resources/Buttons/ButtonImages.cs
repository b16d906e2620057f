using System.Resources;

namespace JALBERIO.FX.Displays.UI.Controls.Resources.Buttons
{
    /// <summary>
    /// The button icons, keyed by display name and button name.
    /// </summary>
    internal class ButtonImages
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("JALBERIO.FX.Displays.UI.Controls.Resources.Buttons.ButtonImages", typeof(ButtonImages).Assembly);
                return resourceMan;
            }
        }
    }
}
