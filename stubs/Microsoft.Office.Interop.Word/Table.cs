// Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word): the tables of a document, their rows, columns and cells.
using System;
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// A table is a list of rows of cells kept outside the story text; Tables.Add puts one mark
    /// paragraph in the main story and inserts the table at that mark's index in the document's
    /// table list, so the list order follows the mark order.
    /// </summary>
    public class Tables
    {
        private Document m_document;

        internal Tables(Document document)
        {
            m_document = document;
        }

        /// <summary>
        /// Puts the table in a paragraph of its own in place of the range; a selection standing
        /// at that point moves into the first cell.
        /// </summary>
        public Table Add(Range Range, int NumRows, int NumColumns, ref object DefaultTableBehavior, ref object AutoFitBehavior)
        {
            // DefaultTableBehavior and AutoFitBehavior are ignored: every column starts at an
            // equal share of TextWidth whatever fit is asked for.
            if (Range.Story != m_document.m_main)
                throw new NotSupportedException("The stand-in holds tables in the main document only, not in a cell, header or footer.");
            Selection selection = m_document.Selection;
            bool atSelection = selection.Range.Story == m_document.m_main && selection.Start == Range.Start && selection.End == Range.Start;
            int start = Range.Start;
            string text = Document.TableMark + "\r";
            if (start > 0 && m_document.m_main[start - 1] != '\r')
                text = "\r" + text;
            m_document.Replace(m_document.m_main, start, Range.End, text);
            int mark = start + text.Length - 2;
            Table table = new Table(m_document, NumRows, NumColumns);
            m_document.m_tableList.Insert(m_document.CountMarks(0, mark), table);
            if (atSelection)
                selection.EnterTable(table);
            return table;
        }
    }

    public class Table
    {
        // A page's text is 6.5 inches wide; wdAutoFitWindow shares it between the columns.
        private const float TextWidth = 468f;

        internal Document m_document;
        internal List<Row> m_rows = new List<Row>();
        private Rows m_rowCollection;
        private Columns m_columns;

        internal Table(Document document, int rows, int columns)
        {
            m_document = document;
            m_rowCollection = new Rows(this);
            m_columns = new Columns(columns, TextWidth / columns);
            InsertRows(0, rows);
        }

        public Application Application
        {
            get { return m_document.Application; }
        }

        public Rows Rows
        {
            get { return m_rowCollection; }
        }

        public Columns Columns
        {
            get { return m_columns; }
        }

        /// <summary>1-based row and column; a cell outside the table throws.</summary>
        public Cell Cell(int Row, int Column)
        {
            return m_rows[Row - 1].m_cells[Column - 1];
        }

        internal void InsertRows(int index, int count)
        {
            for (int i = 0; i < count; i++)
            {
                Cell[] cells = new Cell[m_columns.Count];
                for (int c = 0; c < cells.Length; c++)
                    cells[c] = new Cell(this);
                m_rows.Insert(index, new Row(cells));
            }
        }
    }

    public class Rows
    {
        private Table m_table;

        internal Rows(Table table)
        {
            m_table = table;
        }

        public int Count
        {
            get { return m_table.m_rows.Count; }
        }

        public Row Item(int Index)
        {
            return m_table.m_rows[Index - 1];
        }
    }

    public class Row
    {
        internal Cell[] m_cells;
        private float m_height;

        internal Row(Cell[] cells)
        {
            m_cells = cells;
        }

        public float Height
        {
            get { return m_height; }
            set { m_height = value; }
        }
    }

    public class Columns
    {
        private List<Column> m_columns = new List<Column>();

        internal Columns(int count, float width)
        {
            for (int i = 0; i < count; i++)
                m_columns.Add(new Column(width));
        }

        public int Count
        {
            get { return m_columns.Count; }
        }

        public Column Item(int Index)
        {
            return m_columns[Index - 1];
        }
    }

    public class Column
    {
        private float m_width;

        internal Column(float width)
        {
            m_width = width;
        }

        public float Width
        {
            get { return m_width; }
            set { m_width = value; }
        }
    }

    public class Cell
    {
        internal Table m_table;
        internal string m_text = "";
        internal Font m_font = new Font();
        internal ParagraphFormat m_format = new ParagraphFormat();
        private Shading m_shading = new Shading();

        internal Cell(Table table)
        {
            m_table = table;
        }

        public Range Range
        {
            get { return new Range(this); }
        }

        public Shading Shading
        {
            get { return m_shading; }
        }
    }
}
