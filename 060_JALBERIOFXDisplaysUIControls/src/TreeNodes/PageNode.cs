/*
 * Builds a tree node for a page whose label depends on the work mode and whose image is index 2,
 * selected or not.
 */
using System;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    /// <summary>
    /// Record a tree node associated to a page object and its bind image...
    /// </summary>
    class PageNode : CustomTreeNode<IPage>
    {
        public PageNode(IPage page, WorkMode mode)
            :base(page)
        {
            switch (mode)
            {
                case WorkMode.ButtonAssociation:
                    // The page type's association name replaces the page name; when it is null, as
                    // with a type lacking one, page.Name is shown instead.
                    Text = (page.Type.ButtonAssociationName == null) ? page.Name : page.Type.ButtonAssociationName;
                    break;
                case WorkMode.LedAssociation:
                    Text = (page.Type.LedAssociationName == null) ? page.Name : page.Type.LedAssociationName;
                    break;
                default:
                    Text = page.Name;
                    break;
            }
            ImageIndex = 2;
            SelectedImageIndex = 2;
        }
    }
}
