/*
 * Tree node for an application language, labelled with its description, with the same image index
 * for normal and selected states.
 */
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    class LanguageNode : CustomTreeNode<IApplicationLanguage>
    {
        internal LanguageNode(IApplicationLanguage language) : base(language) 
        {
            Text = language.Description;
            ImageIndex = 1;
            SelectedImageIndex = ImageIndex;
        }
    }
}
