/*
 * Makes a tree node for an application button, labeled with the button name and using one
 * IconFactory key for both its normal and selected images. Each construction also appends a line
 * naming the button and its key to displayLog.txt in the temp folder.
 */
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using System.IO;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    internal class ApplicationButtonNode : CustomTreeNode<IApplicationButton>
    {
        #region Construction

        internal ApplicationButtonNode(IDisplay display, IApplicationButton button)
            : base(button)
        {
            Text = button.Name;
            string key = IconFactory.GetButtonKey(display, button);
            ImageKey =  key;
            SelectedImageKey = key;

            string message = string.Format("Adding button...{0} Key: {1}", button.Name, key);
            Log(message);
        }

        public static void Log(string data) 
        {
            // The file is opened in append mode and closed on every call, so each message reaches
            // disk at once.
            using (StreamWriter writer = new StreamWriter(Path.Combine(Path.GetTempPath(), "displayLog.txt"), true))
            {
                writer.WriteLine(data);
                writer.Flush();
            }
        }
    
        #endregion
    }
}
