/*
 * Tree node for an application item whose text combines an optional assembly prefix, the item's
 * complete name and its type, and whose icon is picked from the field-item, direction and
 * permanence flags. Items marked in use are drawn in blue.
 */
namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes
{
    using System;
    using JALBERIO.Common.Items;

    class ApplicationItemNode : CustomTreeNode<IApplicationItem>
    {
        string mPointType;

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="applicationItem">The item shown by the node.</param>
        internal ApplicationItemNode(IApplicationItem applicationItem, bool inUse)
            : this("", applicationItem, inUse)
        {
            //// Empty
        }

        internal ApplicationItemNode(string assemblyName, IApplicationItem applicationItem, bool inUse)
            : base(applicationItem)
        {
            InnerCreateNode(assemblyName, applicationItem);

            if (inUse)
                this.ForeColor = System.Drawing.Color.Blue;
        }

        void InnerCreateNode(string assemblyName, IApplicationItem applicationItem)
        {
            // The tooltip is only set with a non-empty prefix, so the single-item constructor,
            // which passes an empty string, leaves it empty.
            if (!string.IsNullOrEmpty(assemblyName))
            {
                base.ToolTipText = assemblyName;
            }

            // The prefix is joined with no separator; e.g. an empty prefix, CompleteName "A.B" and
            // a Type printing as "X" give Text "A.B (X)" and PointType "(X)".
            string completeName = assemblyName + applicationItem.CompleteName;
            string displayName = string.Format("{0} ({1})", completeName, applicationItem.Type.ToString());
            base.Text = displayName;
            this.mPointType = string.Format("({0})", applicationItem.Type.ToString());

            // Field items check direction before permanence, while other items check permanence
            // first, so a permanent non-field item gets index 4 whatever its direction.
            if (applicationItem.IsFieldItem)
            {
                if (applicationItem.Direction == eDirection.Input)
                    base.ImageIndex = 5;
                else
                {
                    if (applicationItem.IsPermanent)
                        base.ImageIndex = 6;
                    else
                        base.ImageIndex = 7;
                }
            }
            else
            {
                if (applicationItem.IsPermanent)
                    base.ImageIndex = 4;
                else
                {
                    switch (applicationItem.Direction)
                    {
                        case eDirection.Read:
                            base.ImageIndex = 2;
                            break;
                        case eDirection.Input:
                            base.ImageIndex = 3;
                            break;
                        case eDirection.Output:
                            // Output on a non-field, non-permanent item throws; a direction value
                            // not listed leaves ImageIndex as it was.
                            throw new InvalidProgramException("Unsupported direction.");
                    }
                }
            }

            // Copying the index keeps the same icon when the node is selected.
            base.SelectedImageIndex = base.ImageIndex;
        }

        /// <summary>
        /// Gets the point type of the field item.
        /// </summary>
        public string PointType
        {
            get
            {
                return this.mPointType;
            }
        }
    }
}
