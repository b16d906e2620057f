/*
 * Property grid editor for enum values that draws the shared status icon after the default
 * painting.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Design;
using JALBERIO.Skin.Core.UI;
using JALBERIO.Common.Utilities;


namespace JALBERIO.Skin.Core
{
    public class EnumEditor : UITypeEditor
    {
        public override void PaintValue(PaintValueEventArgs e)
        {
            base.PaintValue(e);
            EditorCommon.PaintStatusIcon(e, this);
        }

        public override Boolean GetPaintValueSupported(ITypeDescriptorContext context)
        {
            // Painting is requested only when the unit is not Ok, so valid values show no icon.
            return (EditableUnit.IsValid(context) != EditableUnit.ValidMode.Ok);
        }
    }
}
