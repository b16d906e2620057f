/*
 * Tree node for a folder that shows the folder name and picks an icon index from the folder's type
 * id.
 */
namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    using System;

    using JALBERIO.Common.Displays.Folders;

    class FolderNode : CustomTreeNode<IFolder>
    {
        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="folder">The folder shown by the node.</param>
        internal FolderNode(IFolder folder)
            : base(folder)
        {
            base.Text = folder.Name;

            // Each type id maps to a fixed index into the tree's image list; indices 0 and 2 are
            // not used by this mapping.
            switch (folder.Type.Id)
            {
                case FolderTypeEnum.Alarm:
                    base.ImageIndex = 3;
                    break;
                case FolderTypeEnum.DigitalAlarm:
                    base.ImageIndex = 5;
                    break;
                case FolderTypeEnum.Graphic:
                    base.ImageIndex = 1;
                    break;
                case FolderTypeEnum.Group:
                    base.ImageIndex = 6;
                    break;
                case FolderTypeEnum.Log:
                    base.ImageIndex = 7;
                    break;
                case FolderTypeEnum.MimicBlock:
                    base.ImageIndex = 8;
                    break;
                case FolderTypeEnum.Numeric:
                    base.ImageIndex = 9;
                    break;
                case FolderTypeEnum.Properties:
                    base.ImageIndex = 10;
                    break;
                case FolderTypeEnum.Textual:
                    base.ImageIndex = 11;
                    break;
                case FolderTypeEnum.Tools:
                    base.ImageIndex = 12;
                    break;
                case FolderTypeEnum.User:
                    base.ImageIndex = 13;
                    break;
                case FolderTypeEnum.Composite:
                    // Composite is the only type whose icon depends on another property: 15 when
                    // the folder is visible in menus, 14 otherwise.
                    base.ImageIndex = ((folder.IsVisibleInMenu)?(15):(14));
                    break;
                case FolderTypeEnum.PointsList:
                    base.ImageIndex = 4;
                    break;
                // Unlisted types leave ImageIndex unchanged, so the node keeps whatever index it
                // already had.
                default:
                    break;
            }

            // SelectedImageIndex mirrors ImageIndex, so selecting the node keeps its icon,
            // including the unchanged value from the default branch.
            base.SelectedImageIndex = base.ImageIndex;
        }
    }
}
