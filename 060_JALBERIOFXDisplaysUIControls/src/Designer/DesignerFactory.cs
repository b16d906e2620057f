/*
 * Builds a ready-to-use design surface for a display, choosing the surface class from the
 * display's category and then tuning layout and text settings from the display's name. Graphic and
 * Matrix displays both get an MUI surface; Segment displays get an LCD surface for every name
 * except "INT7S", which gets a plain Segment surface. Any other category throws. Each surface
 * receives two areas, a client area sized in virtual columns and rows and a silver view area sized
 * in visible columns and rows. Display names with no matching case keep only the settings made
 * before the name switch.
 */
using System;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Displays.UI.Controls.Designer
{
    /// <summary>
    /// Provides factory for creation display specific Designers
    /// </summary>
    internal class DesignerFactory
    {
        /// <summary>
        /// Create a surface for the displayer
        /// </summary>
        /// <param name="display">The display.</param>
        public static IPageSurface CreateSurface(JALBERIO.Common.Displays.IDisplay display)
        {
            // The category alone picks the surface class, and the display name is only looked at
            // inside the chosen builder.
            switch (display.Category)
            {
                // Graphic and Matrix are built identically by the same dot-matrix builder.
                case JALBERIO.Common.Displays.DisplayCategoryEnum.Graphic:
                    return CreateDotMatrixSurface(display);
                case JALBERIO.Common.Displays.DisplayCategoryEnum.Matrix:
                    return CreateDotMatrixSurface(display);
                case JALBERIO.Common.Displays.DisplayCategoryEnum.Segment:
                    return CreateSegmentSurface(display);
                default:
                    // The exception carries the parameter name "display" and the unhandled
                    // category as its actual value.
                    throw new ArgumentOutOfRangeException("display", display.Category, "Category not yet supported.");
            }
        }

        /// <summary>
        /// Create a dotmatrix surface for non-Segment displayer
        /// </summary>
        /// <param name="display">The display.</param>
        private static IPageSurface CreateDotMatrixSurface(JALBERIO.Common.Displays.IDisplay display)
        {
            // Create surface
            MUI surface = new MUI();

            // Set fonts
            surface.TextFontType = FontType.DotMatrix;

            // Set surface properties
            surface.AllowOverlap = true;
            surface.BackColor = display.VisualArea.BackgroundColor;
            // On this surface contained elements drag only horizontally; the segment surface uses
            // None for this setting instead.
            surface.ContainedElementDragMode = UIElementDragMode.Horizontal;
            surface.DisplaySize = new System.Drawing.Size(display.VisualArea.VirtualCols, display.VisualArea.VirtualRows);
            surface.DragRectangleColor = System.Drawing.Color.LightBlue;
            surface.FocusRectangleColor = System.Drawing.Color.White;
            surface.Grid = true;
            // The grid is drawn in a lighter shade of the foreground colour, computed by
            // ControlPaint.Light.
            surface.GridColor = System.Windows.Forms.ControlPaint.Light(display.VisualArea.ForegroundColor);
            // A 1x1 line grid marks every column and row unit of the surface.
            surface.GridSize = new System.Drawing.Size(1, 1);
            surface.GridType = GridType.Line;
            surface.MultiFocusRectangleColor = System.Drawing.Color.Black;
            surface.Name = "surface";
            surface.OverflowColor = System.Drawing.Color.Red;
            surface.SelectionMode = DisplaySelectionMode.Multiple;
            surface.SelectionOpacity = 96;
            surface.TabIndex = 0;
            surface.Text = "displaySurface1";
            surface.TextColor = display.VisualArea.ForegroundColor;
            surface.TextHorizontalOffset = 0;
            surface.TextVerticalOffset = 0;
            surface.ViewSize = new System.Drawing.Size(display.VisualArea.VirtualCols, display.VisualArea.VirtualRows);

            // Add the client area
            surface.Areas.Add(new ClientArea(0, 0, display.VisualArea.VirtualCols, display.VisualArea.VirtualRows));
            // Both areas start at 0,0; with 240 virtual and 120 visible columns, the view area
            // covers the left half of the client area.
            surface.Areas.Add(new ViewArea(0, 0, display.VisualArea.Cols, display.VisualArea.Rows, System.Drawing.Color.Silver));

            // Adjust the font size and the location
            switch (display.Name)
            {
                // The match on the display name is an exact, case-sensitive string comparison;
                // only "MUI" and "MUI_V3" get a location, size and text settings here.
                case "MUI":
                    surface.Location = new System.Drawing.Point(8, 2);
                    surface.Size = new System.Drawing.Size(462, 330);
                    // TextSize is 21 either way; only the vertical offset changes, 2 with the
                    // fonts installed and 0 without.
                    if (surface.FontsInstalled == true)
                    {
                        surface.TextSize = 21;
                        surface.TextVerticalOffset = 2;
                    }
                    else
                    {
                        surface.TextSize = 21;
                        surface.TextVerticalOffset = 0;
                    }
                    break;

                // Same settings as "MUI" except that the width is 600 instead of 462.
                case "MUI_V3":
                    surface.Location = new System.Drawing.Point(8, 2);
                    surface.Size = new System.Drawing.Size(600, 330);
                    if (surface.FontsInstalled == true)
                    {
                        surface.TextSize = 21;
                        surface.TextVerticalOffset = 2;
                    }
                    else
                    {
                        surface.TextSize = 21;
                        surface.TextVerticalOffset = 0;
                    }
                    break;

                // Other dot-matrix names keep the font type, offsets and properties set above,
                // with no location, size or text size assigned here.
                default:
                    break;
            }

            // Done
            return surface;
        }


        /// <summary>
        /// Create a segment surface for segment displayer
        /// </summary>
        /// <param name="display">The display.</param>
        private static IPageSurface CreateSegmentSurface(JALBERIO.Common.Displays.IDisplay display)
        {

            // Create surface
            Segment surface;
            // The variable is typed Segment, so LCD must be assignable to Segment; only the exact
            // name "INT7S" gets the base class.
            if (display.Name != "INT7S")
                surface = new LCD();
            else
                // INT7S is not a real LCD, hence it should not have the sign dots overlayed
                surface = new Segment();

            // Set surface properties
            surface.DigitEffect = true;
            // Colours are set once here for both segment classes; grid and overflow colours depend
            // on the name and are set in the switch.
            surface.BackColor = display.VisualArea.BackgroundColor;
            surface.TextColor = display.VisualArea.ForegroundColor;
            surface.AllowOverlap = true;
            surface.ContainedElementDragMode = UIElementDragMode.None;
            surface.DisplaySize = new System.Drawing.Size(display.PagesInfo.PageVirtualCols, display.PagesInfo.PageVirtualRows);
            surface.FocusRectangleColor = System.Drawing.Color.White;
            surface.Grid = true;
            surface.GridSize = new System.Drawing.Size(1, 1);
            surface.GridType = GridType.Line;
            surface.MultiFocusRectangleColor = System.Drawing.Color.Black;
            surface.Name = "surface";
            surface.SelectionMode = DisplaySelectionMode.Multiple;
            surface.SelectionOpacity = 96;
            surface.TabIndex = 0;
            // Elements drag vertically while ContainedElementDragMode above is None.
            surface.ElementDragMode = UIElementDragMode.Vertical;
            surface.Text = "displaySurface1";

            // Add the client area
            surface.Areas.Add(new ClientArea(0, 0, display.VisualArea.VirtualCols, display.VisualArea.VirtualRows));
            surface.Areas.Add(new ViewArea(0, 0, display.VisualArea.Cols, display.VisualArea.Rows, System.Drawing.Color.Silver));

            // Adjust the font size and the location
            switch (display.Name)
            {
                // "INT7S" gets the Segment7 font, grab handles of size 6 and a width of 240.
                case "INT7S":
                    surface.TextFontType = FontType.Segment7;
                    surface.GrabHandleSize = 6;
                    surface.Location = new System.Drawing.Point(8, 2);
                    surface.Size = new System.Drawing.Size(240, 330);
                    // Both branches set text size 82, horizontal offset 0 and vertical offset -12,
                    // so for this name the result does not depend on FontsInstalled.
                    if (surface.FontsInstalled == true)
                    {
                        surface.TextSize = 82;
                        surface.TextHorizontalOffset = 0;
                        surface.TextVerticalOffset = -12;
                    }
                    else
                    {
                        surface.TextSize = 82;
                        surface.TextHorizontalOffset = 0;
                        surface.TextVerticalOffset = -12;
                    }
                    // Gray grid and fuchsia overflow apply only to "INT7S"; the default case uses
                    // blue and red.
                    surface.GridColor = System.Drawing.Color.Gray;
                    surface.OverflowColor = System.Drawing.Color.Fuchsia;
                    surface.DragRectangleColor = System.Drawing.Color.LightBlue;
                    surface.ViewSize = new System.Drawing.Size(display.VisualArea.VirtualCols, display.VisualArea.VirtualRows);
                    break;



                // Every other segment name, all of them built as LCD above, gets the Segment font,
                // grab handles of size 4 and a width of 500.
                default:
                    surface.TextFontType = FontType.Segment;
                    surface.GrabHandleSize = 4;
                    surface.Location = new System.Drawing.Point(8, 2);
                    surface.Size = new System.Drawing.Size(500, 330);
                    // Text size is 30 either way; the vertical offset is 5 with the fonts
                    // installed and 0 without.
                    if (surface.FontsInstalled == true)
                    {
                        surface.TextSize = 30;
                        surface.TextHorizontalOffset = 0;
                        surface.TextVerticalOffset = 5;
                    }
                    else
                    {
                        surface.TextSize = 30;
                        surface.TextHorizontalOffset = 0;
                        surface.TextVerticalOffset = 0;
                    }
                    surface.GridColor = System.Drawing.Color.Blue;
                    surface.OverflowColor = System.Drawing.Color.Red;
                    surface.DragRectangleColor = System.Drawing.Color.Silver;
                    surface.FocusRectangleColor = System.Drawing.Color.Silver;
                    // ViewSize is assigned in both cases of the switch.
                    surface.ViewSize = new System.Drawing.Size(display.VisualArea.VirtualCols, display.VisualArea.VirtualRows);
                    break;

            }

            // Done
            return surface;
        }


    }
}
