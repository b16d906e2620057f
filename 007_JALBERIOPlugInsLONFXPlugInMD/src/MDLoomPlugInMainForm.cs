using JALBERIO.PlugIns.LON.FXPlugIn;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    /// <summary>
    /// Main window of the MD-20 plug-in: the plug-in window with the commands of its menu definition.
    /// </summary>
    public class MDLoomPlugInMainForm : CommGalvoZoPlugInMainForm
    {
        public MDLoomPlugInMainForm(PlugIn plugIn)
        {
            base.plugIn = plugIn;
            this.Text = "MD-20 LON plug-in";
        }
    }
}
