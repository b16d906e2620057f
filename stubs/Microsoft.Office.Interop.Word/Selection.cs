// Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word): the insertion point of a document, typing into the story or table cell it stands in.
using System;
using System.Text;
using System.Windows.Forms;

namespace Microsoft.Office.Interop.Word
{
    public class Selection
    {
        private Document m_document;
        private StringBuilder m_story;
        private int m_start;
        private int m_end;
        // Set while the selection stands in a table cell.
        private Table m_table;
        private int m_row;
        private int m_column;
        // Place in the main document kept while the header or footer is edited.
        private int m_mainStart;
        private int m_mainEnd;
        private Font m_font = new Font();
        private Shading m_shading = new Shading();
        private Fields m_fields;

        internal Selection(Document document)
        {
            m_document = document;
            m_story = document.m_main;
            m_fields = new Fields(document);
        }

        public Font Font
        {
            get { return m_font; }
        }

        public Shading Shading
        {
            get { return m_shading; }
        }

        public Fields Fields
        {
            get { return m_fields; }
        }

        public int Start
        {
            get { return m_table != null ? m_document.MarkOf(m_table) : m_start; }
            set
            {
                LeaveTable();
                m_start = Math.Max(0, Math.Min(value, m_story.Length));
                if (m_end < m_start)
                    m_end = m_start;
            }
        }

        public int End
        {
            get { return m_table != null ? m_document.MarkOf(m_table) + 1 : m_end; }
            set
            {
                LeaveTable();
                m_end = Math.Max(0, Math.Min(value, m_story.Length));
                if (m_start > m_end)
                    m_start = m_end;
            }
        }

        public Range Range
        {
            get
            {
                if (m_table != null)
                    return m_table.Cell(m_row, m_column).Range;
                return new Range(m_document, m_story, m_start, m_end);
            }
        }

        /// <summary>Replaces the selected text, then the selection stands after what was typed.</summary>
        public void TypeText(string Text)
        {
            if (m_table != null)
            {
                m_table.Cell(m_row, m_column).m_text += Text;
                return;
            }
            int start = m_start;
            m_document.Replace(m_story, m_start, m_end, Text);
            m_start = m_end = start + Text.Length;
        }

        public void TypeParagraph()
        {
            TypeText("\r");
        }

        /// <summary>Pastes the clipboard's text; a picture is not kept, as the document is written as text.</summary>
        public void Paste()
        {
            if (Clipboard.ContainsText())
                TypeText(Clipboard.GetText());
        }

        /// <summary>
        /// Inserts rows above the row holding the selection; when the selection stands in the
        /// paragraph just after a table, the rows are added at the end of that table.
        /// </summary>
        public void InsertRows(ref object NumRows)
        {
            int count = Convert.ToInt32(NumRows);
            if (m_table != null)
            {
                m_table.InsertRows(m_row - 1, count);
                m_row += count;
                return;
            }
            Table table = null;
            if (m_story == m_document.m_main && m_start >= 2 && m_story[m_start - 1] == '\r')
                table = m_document.TableAt(m_start - 2);
            if (table == null)
                throw new InvalidOperationException("This method or property is not available because the selection is not in a table.");
            table.InsertRows(table.m_rows.Count, count);
        }

        /// <summary>The stand-in lays out no pages: the document is one page, so any page is its start.</summary>
        public Range GoTo(ref object What, ref object Which, ref object Count, ref object Name)
        {
            if ((WdGoToItem)What == WdGoToItem.wdGoToPage)
            {
                Start = 0;
                End = 0;
                return Range;
            }
            return GoToNext((WdGoToItem)What);
        }

        /// <summary>
        /// A line is a paragraph or a table row: the selection goes to the next row of its table,
        /// from the last row to the paragraph after the table, else to the next paragraph. With
        /// no next line it stays. There is no next page in a one-page document.
        /// </summary>
        public Range GoToNext(WdGoToItem What)
        {
            if (What == WdGoToItem.wdGoToLine)
            {
                if (m_table != null)
                {
                    if (m_row < m_table.m_rows.Count)
                        m_row++;
                    else
                    {
                        int after = m_document.MarkOf(m_table) + 2;
                        LeaveTable();
                        m_start = m_end = after;
                    }
                }
                else
                {
                    int next = m_story.ToString().IndexOf('\r', m_end);
                    if (next >= 0)
                    {
                        m_start = m_end = next + 1;
                        Table table = m_story == m_document.m_main ? m_document.TableAt(m_start) : null;
                        if (table != null)
                            EnterTable(table);
                    }
                }
            }
            return Range;
        }

        /// <summary>
        /// Moves the end of the selection to the end of the story it stands in (wdStory), leaving
        /// a table; wdMove (or no argument) collapses the selection there, wdExtend keeps its start.
        /// Returns how many characters the end moved.
        /// </summary>
        public int EndKey(ref object Unit, ref object Extend)
        {
            LeaveTable();
            int moved = m_story.Length - m_end;
            m_end = m_story.Length;
            if (!(Extend is WdMovementType) || (WdMovementType)Extend == WdMovementType.wdMove)
                m_start = m_end;
            return moved;
        }

        internal void EnterTable(Table table)
        {
            m_table = table;
            m_row = 1;
            m_column = 1;
        }

        private void LeaveTable()
        {
            if (m_table == null)
                return;
            m_start = m_end = m_document.MarkOf(m_table);
            m_table = null;
        }

        /// <summary>Moves the selection to the end of the header or footer, or back to its place in the main document.</summary>
        internal void Seek(StringBuilder story)
        {
            if (m_story == story)
                return;
            if (m_story == m_document.m_main)
            {
                LeaveTable();
                m_mainStart = m_start;
                m_mainEnd = m_end;
            }
            m_story = story;
            if (story == m_document.m_main)
            {
                m_start = m_mainStart;
                m_end = m_mainEnd;
            }
            else
                m_start = m_end = story.Length;
        }

        /// <summary>Keeps the selection on its text when start..end of its story became length characters.</summary>
        internal void Shift(StringBuilder story, int start, int end, int length)
        {
            if (story != m_story || m_table != null)
                return;
            m_start = Moved(m_start, start, end, length);
            m_end = Moved(m_end, start, end, length);
        }

        private static int Moved(int position, int start, int end, int length)
        {
            if (position >= end)
                return position + length - (end - start);
            return position > start ? start + length : position;
        }
    }
}
