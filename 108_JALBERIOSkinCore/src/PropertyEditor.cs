/*
 * Property grid editor for float values that carry units. It paints the shared status icon in the
 * same way as EnumEditor. Editing opens a modal EditValue dialog set up from the unit's
 * UnitsAttribute, and the dialog's result replaces the value only when the user confirms.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Drawing.Design;

using JALBERIO.Skin.Core.UI;
using JALBERIO.Common.Utilities;


namespace JALBERIO.Skin.Core
{
    public class PropertyEditor : UITypeEditor
    {
        public override void PaintValue(PaintValueEventArgs e)
        {
            base.PaintValue(e);
            EditorCommon.PaintStatusIcon(e, this);
        }

        public override Boolean GetPaintValueSupported(ITypeDescriptorContext context)
        {
            return (EditableUnit.IsValid(context) != EditableUnit.ValidMode.Ok);
        }

        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return System.Drawing.Design.UITypeEditorEditStyle.Modal;
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, Object value)
        {
            IWindowsFormsEditorService edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));

            EditableUnit unit = context.Instance as EditableUnit;
            UnitsAttribute unitInfo = unit.GetInfos(context);
            string name = context.PropertyDescriptor.DisplayName;


            // Min, Max, Step, Decimals, Units and HasInvalid all come from the same attribute
            // FloatConverter uses, so the dialog's limits and precision match the displayed text.
            EditValue dialog = new EditValue(name, unitInfo.Min, unitInfo.Max, unitInfo.Step, unitInfo.Decimals, unitInfo.Units, unitInfo.HasInvalid);
            if (value != null)
            {
                // A null value leaves the dialog at its own default; otherwise the boxed value
                // must be a float.
                dialog.Value = (float)value;
            }

            // Cancelling returns the original value, so the grid records no change.
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                return dialog.Value;
            }
            else
            {
                return value;
            }
        }
    }
}
