// Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word): ranges of a story or of a table cell, their fonts, shading, paragraph format and fields.
using System;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// A story range is a start and end in one StringBuilder story, and a cell range covers the
    /// whole cell text and reports its table's mark as its position; each story range gets a fresh
    /// Font and ParagraphFormat that no text keeps, unlike Word, where a range's font reflects and
    /// changes its text.
    /// </summary>
    public class Range
    {
        private Document m_document;
        private StringBuilder m_story;
        private int m_start;
        private int m_end;
        private Cell m_cell;
        private Font m_font;
        private ParagraphFormat m_format;

        internal Range(Document document, StringBuilder story, int start, int end)
        {
            m_document = document;
            m_story = story;
            m_start = start;
            m_end = end;
            m_font = new Font();
            m_format = new ParagraphFormat();
        }

        /// <summary>The whole content of a cell; its font and paragraph format are the cell's.</summary>
        internal Range(Cell cell)
        {
            m_cell = cell;
            m_document = cell.m_table.m_document;
            m_font = cell.m_font;
            m_format = cell.m_format;
        }

        internal StringBuilder Story
        {
            get { return m_story; }
        }

        internal Cell Cell
        {
            get { return m_cell; }
        }

        internal int Start
        {
            get { return m_cell != null ? m_document.MarkOf(m_cell.m_table) : m_start; }
        }

        internal int End
        {
            get { return m_cell != null ? m_document.MarkOf(m_cell.m_table) + 1 : m_end; }
        }

        public Application Application
        {
            get { return m_document.Application; }
        }

        public Font Font
        {
            get { return m_font; }
        }

        public ParagraphFormat ParagraphFormat
        {
            get { return m_format; }
        }

        /// <summary>Setting replaces the range's content (for a cell, the cell's text).</summary>
        public string Text
        {
            // A cell's text comes back without the end-of-cell characters that Word appends ('\r'
            // and '\a').
            get { return m_cell != null ? m_cell.m_text : m_story.ToString(m_start, m_end - m_start); }
            set
            {
                if (m_cell != null)
                {
                    m_cell.m_text = value;
                    return;
                }
                m_document.Replace(m_story, m_start, m_end, value);
                m_end = m_start + value.Length;
            }
        }
    }

    public class Font
    {
        private string m_name = "Times New Roman";
        private float m_size = 12;
        private int m_bold;
        private int m_italic;
        private WdColor m_color = WdColor.wdColorAutomatic;

        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        public float Size
        {
            get { return m_size; }
            set { m_size = value; }
        }

        public int Bold
        {
            get { return m_bold; }
            set { m_bold = value; }
        }

        public int Italic
        {
            get { return m_italic; }
            set { m_italic = value; }
        }

        public WdColor Color
        {
            get { return m_color; }
            set { m_color = value; }
        }
    }

    public class Shading
    {
        private WdColor m_backgroundPatternColor = WdColor.wdColorAutomatic;

        public WdColor BackgroundPatternColor
        {
            get { return m_backgroundPatternColor; }
            set { m_backgroundPatternColor = value; }
        }
    }

    public class ParagraphFormat
    {
        private WdParagraphAlignment m_alignment = WdParagraphAlignment.wdAlignParagraphLeft;
        private WdBaselineAlignment m_baseLineAlignment = WdBaselineAlignment.wdBaselineAlignAuto;

        public WdParagraphAlignment Alignment
        {
            get { return m_alignment; }
            set { m_alignment = value; }
        }

        public WdBaselineAlignment BaseLineAlignment
        {
            get { return m_baseLineAlignment; }
            set { m_baseLineAlignment = value; }
        }
    }

    public class Fields
    {
        private Document m_document;

        internal Fields(Document document)
        {
            m_document = document;
        }

        /// <summary>
        /// Puts the field's result in place of the range. The stand-in lays out no pages: the
        /// document is one page, so PAGE and NUMPAGES both give 1.
        /// </summary>
        public Field Add(Range Range, ref object Type, ref object Text, ref object PreserveFormatting)
        {
            WdFieldType type = (WdFieldType)Type;
            if (type != WdFieldType.wdFieldPage && type != WdFieldType.wdFieldNumPages)
                throw new NotSupportedException("The stand-in computes PAGE and NUMPAGES fields only.");
            Range.Text = "1";
            return new Field();
        }
    }

    public class Field
    {
    }
}
