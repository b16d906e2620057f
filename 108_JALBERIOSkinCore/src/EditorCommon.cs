/*
 * Draws a status icon over a property grid value whenever the unit's validity check reports
 * anything other than Ok. The status comes from EditableUnit.IsValid on the paint context. Each
 * non-Ok mode picks an icon embedded as a resource beside the invoking editor's type. The bitmap
 * is drawn into the paint bounds and then disposed.
 */
using System.Drawing.Design;
using System.Drawing;

namespace JALBERIO.Skin.Core
{
    public class EditorCommon
    {
        static internal void PaintStatusIcon(PaintValueEventArgs e, UITypeEditor invoker)
        {
            EditableUnit.ValidMode status = EditableUnit.IsValid(e.Context);

            // Ok draws nothing, which matches the editors' GetPaintValueSupported returning false
            // in that case.
            if (status != EditableUnit.ValidMode.Ok)
            {
                Bitmap image = null;
                Color transparent = Color.White;

                switch (status)
                {
                    case EditableUnit.ValidMode.OutOfRange:
                        // Bitmap(Type, string) resolves the name against the type's assembly and
                        // namespace, so the icons must be embedded alongside the calling editor.
                        image = new Bitmap(invoker.GetType(), "resources.outofrange.ico");
                        break;

                    case EditableUnit.ValidMode.Invalid:
                        image = new Bitmap(invoker.GetType(), "resources.invalid.ico");
                        break;

                    case EditableUnit.ValidMode.Timeout:
                        image = new Bitmap(invoker.GetType(), "resources.timeout.ico");
                        break;

                    case EditableUnit.ValidMode.ReferenceNotFound:
                        image = new Bitmap(invoker.GetType(), "resources.referencenotfound.ico");
                        break;

                    case EditableUnit.ValidMode.Network:
                        image = new Bitmap(invoker.GetType(), "resources.networkerror.ico");
                        break;

                    case EditableUnit.ValidMode.BadReference:
                        image = new Bitmap(invoker.GetType(), "resources.uri.ico");
                        break;

                    case EditableUnit.ValidMode.Fail:
                        image = new Bitmap(invoker.GetType(), "resources.fail.ico");
                        break;
                }

                // A fresh bitmap is loaded on every paint, so it is disposed straight after
                // drawing.
                using (image)
                {
                    e.Graphics.DrawImage(image, e.Bounds);
                }
            }
        }
    }
}
