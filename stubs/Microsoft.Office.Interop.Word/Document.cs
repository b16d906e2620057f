// Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word): a document kept in memory, written as plain text (RTF for .rtf) by SaveAs and Save.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// The main story is text with '\r' between paragraphs; each table stands in it as one
    /// TableMark character in a paragraph of its own, the tables being kept in m_tableList in the
    /// order of their marks. The header and footer stories hold plain text.
    /// </summary>
    public class Document
    {
        /// <summary>
        /// Keeps a Word document wholly in memory instead of driving Word: text lives in three
        /// StringBuilder stories, each table is one mark character with its cells held in a list,
        /// and saving writes text or a plain RTF file rather than a Word file.
        /// </summary>
        internal const char TableMark = '\u0001';

        private Application m_application;
        internal StringBuilder m_main = new StringBuilder();
        internal StringBuilder m_header = new StringBuilder();
        internal StringBuilder m_footer = new StringBuilder();
        internal List<Table> m_tableList = new List<Table>();
        private Tables m_tables;
        private Selection m_selection;
        private Window m_window;
        private string m_fullName;

        internal Document(Application application)
        {
            m_application = application;
            m_tables = new Tables(this);
            m_selection = new Selection(this);
            m_window = new Window(this);
        }

        public Application Application
        {
            get { return m_application; }
        }

        public Window ActiveWindow
        {
            get { return m_window; }
        }

        public Tables Tables
        {
            get { return m_tables; }
        }

        /// <summary>Path given to SaveAs, null while the document has never been saved.</summary>
        internal string FullName
        {
            get { return m_fullName; }
        }

        internal Selection Selection
        {
            get { return m_selection; }
        }

        public Range Range(ref object Start, ref object End)
        {
            // Positions count each table as its one mark character, whereas in Word a table's cell
            // text and cell marks take positions of their own.
            int start = Math.Min(Convert.ToInt32(Start), m_main.Length);
            int end = Math.Min(Convert.ToInt32(End), m_main.Length);
            return new Range(this, m_main, start, Math.Max(start, end));
        }

        /// <summary>Writes the document to FileName at once; later Save calls write there too.</summary>
        public void SaveAs(ref object FileName, ref object FileFormat, ref object LockComments, ref object Password,
            ref object AddToRecentFiles, ref object WritePassword, ref object ReadOnlyRecommended,
            ref object EmbedTrueTypeFonts, ref object SaveNativePictureFormat, ref object SaveFormsData,
            ref object SaveAsAOCELetter)
        {
            // Only FileName is used: the extension alone picks RTF or text, unlike Word, where
            // FileFormat picks the format; the other arguments are ignored.
            m_fullName = Path.GetFullPath((string)FileName);
            Save();
        }

        public void Save()
        {
            if (m_fullName == null)
                throw new InvalidOperationException("The document has no file name: use SaveAs.");
            if (string.Equals(Path.GetExtension(m_fullName), ".rtf", StringComparison.OrdinalIgnoreCase))
                File.WriteAllText(m_fullName, ToRtf(), Encoding.ASCII);
            else
                File.WriteAllText(m_fullName, ToText(), Encoding.UTF8);
        }

        public void Close(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument)
        {
            // wdPromptToSaveChanges, or no argument, closes without saving or asking, where Word
            // would prompt for unsaved changes.
            if (SaveChanges is WdSaveOptions && (WdSaveOptions)SaveChanges == WdSaveOptions.wdSaveChanges)
                Save();
            m_application.Documents.Remove(this);
        }

        /// <summary>Replaces start..end of a story by text; tables whose marks are removed go too.</summary>
        internal void Replace(StringBuilder story, int start, int end, string text)
        {
            if (story == m_main)
            {
                int first = CountMarks(0, start);
                m_tableList.RemoveRange(first, CountMarks(start, end));
            }
            story.Remove(start, end - start);
            story.Insert(start, text);
            m_selection.Shift(story, start, end, text.Length);
        }

        internal int CountMarks(int start, int end)
        {
            int count = 0;
            for (int i = start; i < end; i++)
                if (m_main[i] == TableMark)
                    count++;
            return count;
        }

        /// <summary>Position of the table's mark in the main story.</summary>
        internal int MarkOf(Table table)
        {
            int index = m_tableList.IndexOf(table);
            for (int i = 0; i < m_main.Length; i++)
                if (m_main[i] == TableMark && index-- == 0)
                    return i;
            throw new InvalidOperationException("The table is no longer in the document.");
        }

        /// <summary>Table whose mark is at position, or null.</summary>
        internal Table TableAt(int position)
        {
            if (position < 0 || position >= m_main.Length || m_main[position] != TableMark)
                return null;
            return m_tableList[CountMarks(0, position)];
        }

        /// <summary>Stories one after the other, paragraphs as lines, table rows as tab-separated cells.</summary>
        internal string ToText()
        {
            StringBuilder text = new StringBuilder();
            if (m_header.Length > 0)
                text.AppendLine(m_header.ToString().Replace("\r", Environment.NewLine));
            int table = 0;
            foreach (string paragraph in m_main.ToString().Split('\r'))
            {
                if (paragraph == TableMark.ToString())
                {
                    foreach (Row row in m_tableList[table++].m_rows)
                    {
                        string[] cells = new string[row.m_cells.Length];
                        for (int i = 0; i < row.m_cells.Length; i++)
                            cells[i] = row.m_cells[i].m_text.Replace("\r", " ");
                        text.AppendLine(string.Join("\t", cells));
                    }
                }
                else
                    text.AppendLine(paragraph);
            }
            if (m_footer.Length > 0)
                text.AppendLine(m_footer.ToString().Replace("\r", Environment.NewLine));
            return text.ToString();
        }

        internal string ToRtf()
        {
            // Every run is written in Verdana at 9 points (fs18 counts half-points); fonts,
            // colours, shading and alignment set through the object model are not saved.
            StringBuilder rtf = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 Verdana;}}\\fs18\r\n");
            if (m_header.Length > 0)
                rtf.Append("{\\header ").Append(RtfText(m_header.ToString())).Append("\\par}\r\n");
            if (m_footer.Length > 0)
                rtf.Append("{\\footer ").Append(RtfText(m_footer.ToString())).Append("\\par}\r\n");
            int table = 0;
            foreach (string paragraph in m_main.ToString().Split('\r'))
            {
                if (paragraph == TableMark.ToString())
                {
                    Table current = m_tableList[table++];
                    foreach (Row row in current.m_rows)
                    {
                        rtf.Append("\\trowd");
                        float right = 0;
                        for (int i = 0; i < row.m_cells.Length; i++)
                        {
                            right += current.Columns.Item(i + 1).Width;
                            rtf.Append("\\cellx").Append((int)(right * 20));
                        }
                        rtf.Append("\r\n");
                        foreach (Cell cell in row.m_cells)
                            rtf.Append("\\pard\\intbl ").Append(RtfText(cell.m_text)).Append("\\cell");
                        rtf.Append("\\row\r\n");
                    }
                    rtf.Append("\\pard\r\n");
                }
                else
                    rtf.Append(RtfText(paragraph)).Append("\\par\r\n");
            }
            return rtf.Append("}\r\n").ToString();
        }

        private static string RtfText(string text)
        {
            StringBuilder rtf = new StringBuilder();
            foreach (char c in text)
            {
                if (c == '\\' || c == '{' || c == '}')
                    rtf.Append('\\').Append(c);
                else if (c == '\t')
                    rtf.Append("\\tab ");
                else if (c == '\r')
                    rtf.Append("\\par ");
                else if (c > 127)
                    rtf.Append("\\u").Append((int)(short)c).Append('?');
                else
                    rtf.Append(c);
            }
            return rtf.ToString();
        }
    }

    public class Window
    {
        private View m_view;
        private Panes m_panes;

        internal Window(Document document)
        {
            m_view = new View(document);
            m_panes = new Panes(this);
        }

        public View View
        {
            get { return m_view; }
        }

        public Panes Panes
        {
            get { return m_panes; }
        }

        public Pane ActivePane
        {
            get { return m_panes.Item(1); }
        }
    }

    /// <summary>The stand-in shows one pane: the document is never split.</summary>
    public class Panes
    {
        private List<Pane> m_panes = new List<Pane>();

        internal Panes(Window window)
        {
            m_panes.Add(new Pane(window));
        }

        internal int Count
        {
            get { return m_panes.Count; }
        }

        /// <summary>1-based, as in Word.</summary>
        public Pane Item(int Index)
        {
            return m_panes[Index - 1];
        }

        internal void Remove(Pane pane)
        {
            m_panes.Remove(pane);
        }
    }

    public class Pane
    {
        private Window m_window;

        internal Pane(Window window)
        {
            m_window = window;
        }

        public View View
        {
            get { return m_window.View; }
        }

        public void Close()
        {
            m_window.Panes.Remove(this);
        }
    }

    public class View
    {
        private Document m_document;
        private WdViewType m_type = WdViewType.wdPrintView;
        private WdSeekView m_seekView = WdSeekView.wdSeekMainDocument;

        internal View(Document document)
        {
            m_document = document;
        }

        public WdSpecialPane SplitSpecial
        {
            // Always wdPaneNone here, where Word reports the special pane that is open.
            get { return WdSpecialPane.wdPaneNone; }
        }

        public WdViewType Type
        {
            get { return m_type; }
            set { m_type = value; }
        }

        /// <summary>Moves the selection to the end of the header or footer, or back into the main document.</summary>
        public WdSeekView SeekView
        {
            get { return m_seekView; }
            set
            {
                // As in Word, headers and footers can only be reached in print layout.
                if (value != WdSeekView.wdSeekMainDocument && m_type != WdViewType.wdPrintView)
                    throw new InvalidOperationException("This view is not available.");
                m_seekView = value;
                m_document.Selection.Seek(value == WdSeekView.wdSeekCurrentPageHeader ? m_document.m_header
                    : value == WdSeekView.wdSeekCurrentPageFooter ? m_document.m_footer : m_document.m_main);
            }
        }
    }
}
