/*
 * Tests JALBERIOGrid through a small ITableModel that supplies columns, headers, widths, values,
 * styles, tooltips and the grid menu, and receives RefreshRow after an accepted edit. The first
 * test covers that round trip and OnCellValueChanged with its Cancel flag. The second builds a
 * tree of rows and checks insertion order, Level, visibility under expand and collapse, and
 * subtree removal.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.UI.UserControls.TableDataGridView;
using Xunit;

// WinForms controls are made on one thread at a time: Mono's WinForms is not safe across threads.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace UI.Tests
{
    public class GridTests
    {
        /// <summary>Model over string[] items: column 0 read-only, every refresh counted.</summary>
        class ItemsModel : ITableModel
        {
            /// <summary>
            /// Every row the grid passes to RefreshRow, in call order; the first test clears it
            /// after building the row so only refreshes caused by edits are counted.
            /// </summary>
            public List<JALBERIOGridRow> Refreshed = new List<JALBERIOGridRow>();
            public ContextMenuStrip GridMenu = new ContextMenuStrip();

            public int GetColumnCount() { return 2; }
            public object GetColumnHeader(int column) { return column == 0 ? "Name" : "Value"; }
            /// <summary>
            /// Column 0 is 80 wide and column 1 is 80 + 1 * 40 = 120, the width asserted below.
            /// </summary>
            public int GetColumnWidth(int column) { return 80 + column * 40; }
            /// <summary>
            /// Only a null row gets a menu, and the test expects the grid to install that one as
            /// the inner grid's ContextMenuStrip, so a null row stands for the grid as a whole.
            /// </summary>
            public ContextMenuStrip GetContextMenu(JALBERIOGridRow row, int column) { return row == null ? GridMenu : null; }
            public DataGridViewCell GetGridCell(JALBERIOGridRow row, int column) { return new DataGridViewTextBoxCell(); }
            /// <summary>
            /// Rows must be added with a string[] item: the column number indexes that array.
            /// </summary>
            public object GetValue(JALBERIOGridRow row, int column) { return ((string[])row.BoundItem)[column]; }
            public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow row, int column)
            {
                JALBERIOGridCellStyle style = new JALBERIOGridCellStyle();
                style.ReadOnly = column == 0;
                return style;
            }
            public string GetToolTip(JALBERIOGridRow row, int column) { return "tip " + column; }
            public void RefreshRow(JALBERIOGridRow row) { Refreshed.Add(row); }
        }

        [Fact]
        public void GridBuildsColumnsAndRowsFromItsModelAndRaisesValueChanges()
        {
            ItemsModel model = new ItemsModel();
            JALBERIOGrid grid = new JALBERIOGrid();
            grid.TableModel = model;

            Assert.Equal(new[] { "Name", "Value" }, new[] { grid.GetColumn(0).HeaderText, grid.GetColumn(1).HeaderText });
            Assert.Equal(120, grid.GetColumn(1).Width);
            Assert.Same(model.GridMenu, grid.InnerGrid.ContextMenuStrip);

            JALBERIOGridRow row = grid.AddRow(null, new[] { "Setpoint", "21.5" });
            Assert.Equal(new object[] { "Setpoint", "21.5" }, new[] { row.Cells[0].Value, row.Cells[1].Value });
            Assert.Equal(new[] { true, false }, new[] { row.Cells[0].ReadOnly, row.Cells[1].ReadOnly });
            Assert.Equal("tip 1", row.Cells[1].ToolTipText);

            List<JALBERIOGridCellEventArgs> raised = new List<JALBERIOGridCellEventArgs>();
            bool cancel = false;
            grid.OnCellValueChanged += delegate(object sender, JALBERIOGridCellEventArgs e) { raised.Add(e); e.Cancel = cancel; };

            model.Refreshed.Clear();
            // Setting the cell value raises OnCellValueChanged with column 1, row 0 and the new
            // text, then refreshes the row through the model once.
            row.Cells[1].Value = "22";
            Assert.Same(row, raised[0].BoundRow);
            Assert.Equal(new object[] { 1, 0, "22" }, new object[] { raised[0].ColumnIndex, raised[0].RowIndex, raised[0].Value });
            Assert.Equal(new[] { row }, model.Refreshed);

            // A cancelled change keeps the value but the row is not refreshed.
            cancel = true;
            row.Cells[1].Value = "23";
            // The handler ran again, but with Cancel set RefreshRow is not called, so Refreshed
            // keeps only the first entry.
            Assert.Equal(2, raised.Count);
            Assert.Single(model.Refreshed);
        }

        [Fact]
        public void ChildRowsGoBelowTheirParentsSubtreeAndToggleWithIt()
        {
            JALBERIOGrid grid = new JALBERIOGrid();
            grid.TableModel = new ItemsModel();

            JALBERIOGridRow first = grid.AddRow(null, new[] { "Controller 1", "" });
            JALBERIOGridRow second = grid.AddRow(null, new[] { "Controller 2", "" });
            // Trace: first is 0 and second 1; child goes after first's subtree at 1, pushing
            // second to 2; grandChild goes after child at 2; child2 goes after first, child and
            // grandChild at 3, so second ends at 4.
            JALBERIOGridRow child = grid.AddRow(first, new[] { "AI 1", "" });
            JALBERIOGridRow grandChild = grid.AddRow(child, new[] { "Alarm", "" });
            JALBERIOGridRow child2 = grid.AddRow(first, new[] { "AI 2", "" });

            Assert.Equal(new[] { 0, 1, 2, 3, 4 }, new[] { first.Index, child.Index, grandChild.Index, child2.Index, second.Index });
            Assert.Equal(new[] { 0, 1, 2 }, new[] { first.Level, child.Level, grandChild.Level });

            // Children start hidden under a collapsed parent.
            Assert.Equal(ExpandedStatus.Collapsed, first.Expanded);
            Assert.False(child.Visible);

            first.ToggleExpanded();
            // Opening first shows its direct children only; grandChild stays hidden because child
            // is still collapsed.
            Assert.Equal(new[] { true, false, true }, new[] { child.Visible, grandChild.Visible, child2.Visible });
            grid.ExpandAllNodes(-1);
            Assert.True(grandChild.Visible);
            grid.CollapseAllNodes();
            Assert.Equal(new[] { false, false, false }, new[] { child.Visible, grandChild.Visible, child2.Visible });

            // Removing child also removes grandChild from the rows and drops child from
            // first.ChildrenNodes.
            grid.RemoveRow(child);
            Assert.Equal(new[] { first, child2, second }, new[] { grid.Rows[0], grid.Rows[1], grid.Rows[2] });
            Assert.Equal(new[] { child2 }, first.ChildrenNodes);
        }
    }
}
