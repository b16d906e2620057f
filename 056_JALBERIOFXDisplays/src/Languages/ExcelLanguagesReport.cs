/*
 * Exports an application's languages to an XML spreadsheet and reads such a sheet back to add
 * languages and update texts. Saving first collects one RowData per master system text and per
 * used master user text into _rows. It then writes fixed header markup, six instruction rows, a
 * column header row, a hidden row of language IDs, a y/n selection row and one row per text, each
 * padded to COLUMNS_NUMBER cells. Loading parses the sheet into rows keyed from 1 after the
 * instruction rows, first with XmlDocument and, if that throws, with plain string searches. The
 * keyed rows become a Display/Languages XML element that ApdDisplayApplicationParser applies to
 * the application.
 */
using System;
using System.IO;
using System.Collections.Generic;
using JALBERIO.Common;
using JALBERIO.Common.Displays;
using System.Xml;
using JALBERIO.FX.Profiles.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.Languages
{
    /// <summary>
    /// The sheet layout is fixed: columns 1 to 4 hold Type, Id, CapId and SwId, column 5 MaxLength,
    /// column 6 the master language and columns 7 to 10 up to four other languages. The writer and
    /// both parsers depend on these positions.
    /// </summary>
    public class ExcelLanguagesReport : IApplicationLanguagesReportBuilder, IBuilder
    {

        /// <summary>
        /// Cells per text row: five fixed cells plus five language cells. It is also the table's
        /// ss:ExpandedColumnCount and the minimum number of slots in every parsed row.
        /// </summary>
        internal const int COLUMNS_NUMBER = 10;
        /// <summary>
        /// Number of language columns; _buildLanguages pads the language map with placeholders up
        /// to this count, e.g. 2 real languages get placeholders keyed "2", "3" and "4".
        /// </summary>
        internal const int LANGUAGES_NUM = 5;
        /// <summary>
        /// Used as a column count, not a row count: the left instruction cell merges across it
        /// minus one, the master language sits at 0-based index HEADER_ROWS_NUMBER + 1 = 5, and
        /// imported languages start at HEADER_ROWS_NUMBER + 2 = 6.
        /// </summary>
        internal const int HEADER_ROWS_NUMBER = 4;
        internal const int INSTRUCTIONS_ROWS_NUMBER = 6;
        /// <summary>
        /// Parsed rows 1 to 3 (descriptions, IDs, y/n flags) come before the texts, so text rows
        /// start at key HIDDEN_HEADER_ROWS + 1 = 4.
        /// </summary>
        internal const int HIDDEN_HEADER_ROWS = 3;

        internal const string DEFAULT_TABLE_FOOTER = "</Table>";
        internal const string DEFAULT_ROW_HEADER = "<Row ss:StyleID=\"Default\">";
        internal const string BOLD_ROW_HEADER = "<Row ss:StyleID=\"BoldAndUnderline\">";
        internal const string DEFAULT_ROW_FOOTER = "</Row>";

        /// <summary>
        /// These fragments are both written to the file and searched for by
        /// _parseStringLanguagesFile and _getNextRow, so changing their text changes what the
        /// string parser can find.
        /// </summary>
        internal const string DEFAULT_DATA_HEADER = "<Data ss:Type=\"String\">";
        internal const string DEFAULT_CELL_HEADER = "<Cell><Data ss:Type=\"String\">";
        internal const string DEFAULT_CELL_FOOTER = "</Data></Cell>";

        internal const string HEADER_TYPE = "Type";
        internal const string HEADER_MAX_LENGTH = "MaxLength";

        /// <summary>
        /// Filled by _buildLanguages(IApplicationLanguages) and read by _buildLanguagesFile; each
        /// save replaces it, so the two calls must run in that order on the same instance.
        /// </summary>
        private IList<RowData> _rows;

        /// <summary>
        /// The argument must be a DisplayApplication; otherwise the cast yields null, and the
        /// resulting NullReferenceException surfaces through the wrapping exception below.
        /// </summary>
        public void SaveLanguagesReport(IDisplayApplication displayAppl, string filename)
        {
            try
            {
                DisplayApplication dAppl = displayAppl as DisplayApplication;
                Dictionary<string, string> langs = _buildLanguages(dAppl.Languages);
                _buildLanguagesFile(filename, dAppl, langs);
            }
            catch (Exception e)
            {
                // Only the message of the caught exception is carried over; its type and stack
                // trace are not kept.
                throw new Exception("Languages file cannot be saved due to the following: \n\r" + e.Message);
            }
        }

        /// <summary>
        /// Parses the file into numbered rows and then applies them; when fewer than three rows are
        /// parsed, the application is left unchanged.
        /// </summary>
        public void LoadLanguagesReport(IDisplayApplication dispAppl, string filename)
        {
            try
            {
                IDictionary<int, String[]> allRows = _parseLanguagesFile(filename);
                _parseLanguages(dispAppl as DisplayApplication, allRows);
            }
            catch (Exception e)
            {

                Console.WriteLine(e.StackTrace);
                // Any failure, including int.Parse errors on CapId cells, is rethrown as a plain
                // Exception that carries only the message, after the stack trace is printed to the
                // console.
                throw new Exception("Languages file cannot be loaded due to the following \r\n" + e.Message);
            }
        }

        /// <summary>
        /// The string parser runs only when the XML parser throws, because the XML parser otherwise
        /// returns a dictionary, possibly empty, never null. Errors from the string parser
        /// propagate to the caller.
        /// </summary>
        private IDictionary<int, String[]> _parseLanguagesFile(string filename)
        {
            IDictionary<int, String[]> objectsByRows = null;

            try
            {
                objectsByRows = _parseXMLLanguagesFile(filename);
            }
            catch (Exception e)
            {
                Console.WriteLine(e.StackTrace);
            }
            if (objectsByRows == null)
            {
                objectsByRows = _parseStringLanguagesFile(filename);
            }

            return objectsByRows;
        }

        /// <summary>
        /// Fallback for files XmlDocument cannot load: decodes the five predefined entities over
        /// the whole text, cuts out the first &lt;Table ... &lt;/Table&gt; block with CRLF removed,
        /// and walks it row by row with IndexOf.
        /// </summary>
        private IDictionary<int, String[]> _parseStringLanguagesFile(string filename)
        {
            StreamReader reader = new StreamReader(filename);
            string theWorksheet = reader.ReadToEnd();

            theWorksheet = theWorksheet.Replace("&lt;", "<");
            theWorksheet = theWorksheet.Replace("&gt;", ">");
            // "&amp;" is replaced after "&lt;" and "&gt;", so "&amp;lt;" comes out as "&lt;"
            // rather than "<".
            theWorksheet = theWorksheet.Replace("&amp;", "&");
            theWorksheet = theWorksheet.Replace("&apos;", "'");
            theWorksheet = theWorksheet.Replace("&quot;", "\"");
            reader.Close();

            int tableIndex = theWorksheet.IndexOf("<Table");
            // A file without "<Table" gives -1 here, and Substring throws
            // ArgumentOutOfRangeException, which LoadLanguagesReport wraps.
            string theTable = theWorksheet.Substring(tableIndex);
            int tableClosureIndex = theTable.IndexOf(ExcelLanguagesReport.DEFAULT_TABLE_FOOTER);
            theTable = theTable.Substring(0, tableClosureIndex + ExcelLanguagesReport.DEFAULT_TABLE_FOOTER.Length);
            theTable = theTable.Replace("\r\n", "");
            // The first row found here is never stored: each loop pass first cuts past the current
            // row and only then looks for the next one.
            int nextRowIndex = theTable.IndexOf("<Row");
            int nextRowClosure = theTable.IndexOf(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
            int index = 0;
            int count = 0;

            IDictionary<int, String[]> objectsByRow = new Dictionary<int, String[]>();
            // Stops as soon as either "<Row" or "</Row>" is missing from the rest of the table.
            while ((nextRowIndex >= 0) && (nextRowClosure >= 0))
            {
                theTable = theTable.Substring(nextRowClosure + ExcelLanguagesReport.DEFAULT_ROW_FOOTER.Length);
                nextRowIndex = theTable.IndexOf("<Row");
                nextRowClosure = theTable.IndexOf(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
                if ((nextRowIndex >= 0) && (nextRowClosure >= 0))
                {
                    // count = k refers to the (k+1)-th row of the table, so count >= 6 first holds
                    // at row 7, the column header row. This matches the XML parser skipping six
                    // rows, and index again starts at 1.
                    count++;
                    if (count >= 6)
                    {
                        index++;
                        // The substring runs from the next "<Row" to the end of its "</Row>". The
                        // next "<Row" may start at index 0 once line breaks have been removed.
                        String nextRow = theTable.Substring(nextRowIndex, nextRowClosure + ExcelLanguagesReport.DEFAULT_ROW_FOOTER.Length - nextRowIndex);
                        String[] tableRow = _getNextRow(nextRow);
                        objectsByRow.Add(index, tableRow);
                    }
                }
            }
            return objectsByRow;
        }

        /// <summary>
        /// Extracts up to COLUMNS_NUMBER cell texts from one row's markup in order of appearance.
        /// Only cells closed by &lt;/Data&gt;&lt;/Cell&gt; are counted and ss:Index is not read, so
        /// positions follow the markup order. Slots after the last cell found stay null.
        /// </summary>
        private string[] _getNextRow(string nextRow)
        {
            int dataIndex = nextRow.IndexOf(ExcelLanguagesReport.DEFAULT_DATA_HEADER);
            int dataClosure = nextRow.IndexOf(ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            int index = 0;
            string[] lastRow = new string[ExcelLanguagesReport.COLUMNS_NUMBER];
            // The loop ends when no further string data header is left in the rest of the row,
            // even if cells of another type follow.
            while (dataIndex > 0 && index < ExcelLanguagesReport.COLUMNS_NUMBER)
            {
                string oText = "";
                if (dataIndex != dataClosure)
                {
                    int dataIndex2 = dataIndex + ExcelLanguagesReport.DEFAULT_DATA_HEADER.Length;
                    int length = dataClosure - dataIndex - ExcelLanguagesReport.DEFAULT_DATA_HEADER.Length;
                    // A negative length means the next </Data></Cell> comes before the next string
                    // data header, so the current cell's Data tag differs from
                    // DEFAULT_DATA_HEADER. Example: <Cell><Data ss:Type="Number">3</Data></Cell>
                    // followed by a string cell; the text is taken from just after the first
                    // "<Data ...>" tag up to that closure, giving "3".
                    if (length < 0) // test if there are options
                    {
                        // Searches from the start of the remaining row, which after the earlier
                        // cuts begins at the current cell.
                        dataIndex = nextRow.IndexOf("<Data");
                        dataIndex2 = dataIndex + nextRow.Substring(dataIndex).IndexOf(">") + 1;
                        length = dataClosure - dataIndex2;
                    }

                    oText = nextRow.Substring(dataIndex2, length);
                }
                lastRow[index] = oText;
                index++;
                // Drops everything through the current cell so the next IndexOf calls find the
                // following cell.
                nextRow = nextRow.Substring(dataClosure + ExcelLanguagesReport.DEFAULT_CELL_FOOTER.Length);

                dataIndex = nextRow.IndexOf(ExcelLanguagesReport.DEFAULT_DATA_HEADER);
                dataClosure = nextRow.IndexOf(ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            }
            return lastRow;
        }


        /// <summary>
        /// Reads only the first Worksheet and its first Table, and treats the child nodes of each
        /// Row as its cells.
        /// </summary>
        private IDictionary<int, String[]> _parseXMLLanguagesFile(string filename)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            // With no resolver, external DTDs and entities the file refers to are not fetched
            // during Load.
            doc.XmlResolver = null;
            doc.Load(filename);
            System.Xml.XmlNodeList worksheets = doc.DocumentElement.GetElementsByTagName("Worksheet");
            // A document with no Worksheet or Table makes the indexer return null and the next
            // call throw, which sends parsing to the string fallback.
            System.Xml.XmlNodeList tables = (worksheets[0] as System.Xml.XmlElement).GetElementsByTagName("Table");
            System.Xml.XmlNodeList nextRows = (tables[0] as System.Xml.XmlElement).GetElementsByTagName("Row");
            int rowIndex = 0;
            int count = 0;
            IDictionary<int, String[]> objectsByRow = new Dictionary<int, String[]>();
            foreach (System.Xml.XmlNode nextRow in nextRows)
            {
                count++;
                // Skips the first six rows, the instructions, so rowIndex 1 is the column header
                // row. Each row holds at least COLUMNS_NUMBER entries; omitted cells, placed by
                // their ss:Index, and cells without data are stored as empty.
                if (count > 6)
                {
                    rowIndex++;
                    System.Xml.XmlNodeList rowData = nextRow.ChildNodes;
                    int size = rowData.Count;
                    // Rows with more than COLUMNS_NUMBER cells keep all of them; shorter rows are
                    // padded with empty strings, so indexes 0 to 9 always exist.
                    string[] tableRow = new string[Math.Max(size, ExcelLanguagesReport.COLUMNS_NUMBER)];
                    for (int k = 0; k < tableRow.Length; k++)
                    {
                        tableRow[k] = "";
                    }
                    int arrayCount = 0;

                    foreach (System.Xml.XmlNode nextData in rowData)
                    {
                        System.Xml.XmlElement cell = nextData as System.Xml.XmlElement;
                        // The attribute is read in the namespace bound to the ss: prefix; a child
                        // that is not an element gives no index.
                        string cellIndex = (cell != null) ? cell.GetAttribute("Index", "urn:schemas-microsoft-com:office:spreadsheet") : "";
                        if (cellIndex.Length > 0)
                        {
                            // ss:Index is 1-based and resets the position: after cells 1 and 2,
                            // <Cell ss:Index="7"> goes to slot 6 and a following cell without an
                            // index goes to slot 7.
                            arrayCount = int.Parse(cellIndex) - 1;
                        }
                        // The cell's first child is taken as its Data element; a cell with no
                        // child gives an empty string.
                        System.Xml.XmlNode theNode = nextData.FirstChild;
                        // Positions outside the array, such as from an ss:Index of 0 or beyond the
                        // row length, are dropped.
                        if (arrayCount >= 0 && arrayCount < tableRow.Length)
                        {
                            tableRow[arrayCount] = (theNode != null) ? theNode.InnerText : "";
                        }
                        arrayCount++;
                    }
                    // Keys run 1, 2, 3 and so on without gaps, which _parseLanguages relies on
                    // when it reads every key from 4 up to Count.
                    objectsByRow.Add(rowIndex, tableRow);
                }
            }
            return objectsByRow;
        }


        /// <summary>
        /// Builds a Display/Languages XML element from the parsed rows and hands it to
        /// ApdDisplayApplicationParser.
        /// </summary>
        private void _parseLanguages(DisplayApplication displayAppl, IDictionary<int, String[]> allRows)
        {
            if ((allRows == null) || (allRows.Count < 3))
            {
                return;
            }

            // Row keys: 1 is the column header row with the language descriptions, 2 the hidden
            // language ID row, 3 the y/n row.
            String[] langRow = allRows[2];
            String[] langDesc = allRows[1];
            String[] langOptions = allRows[3];

            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            System.Xml.XmlElement disp = doc.CreateElement("Display");
            System.Xml.XmlElement langs = JALBERIO.Utilities.Xml.XmlUtility.AddNode(doc, disp, "Languages");
            // Four slots, one for each imported language at index 6 to 9; a slot stays null when
            // its column is not imported.
            System.Xml.XmlElement[] allLanguages = new System.Xml.XmlElement[ExcelLanguagesReport.COLUMNS_NUMBER - ExcelLanguagesReport.HEADER_ROWS_NUMBER - 2];

            // Starts at index 6, so the master language at index 5 is never read back; only the
            // four other language columns are.
            for (int i = ExcelLanguagesReport.HEADER_ROWS_NUMBER + 2; i < ExcelLanguagesReport.COLUMNS_NUMBER; i++)
            {
                string theValue = langOptions[i];
                // Any value other than n or N, including an empty cell, selects the column.
                if (!theValue.ToLower().Equals("n"))
                {
                    string theDesc = langDesc[i];
                    string theId = langRow[i];
                    // A column whose ID the application does not know is treated as a new
                    // language; the saved sheet writes -1 for placeholder columns.
                    if (!displayAppl.Languages.ContainsLanguage(theId))
                    {
                        // we don't know about this language, so we add it to the languages list 
                        // If the Id is -1 and the language description already exists, the column is skipped. 
                        // Else we create a new language
                        bool bIgnoreSystemTexts = false;
                        if (theId.Equals("-1"))
                        {                            
                            foreach (IApplicationLanguage language in displayAppl.Languages)
                            {
                                // The description comparison ignores case, so "abc" in the sheet
                                // matches an existing "ABC".
                                if (language.Description.ToLower().Equals(theDesc.ToLower()))
                                {
                                    bIgnoreSystemTexts = true;
                                    break;
                                }
                            }
                            if (bIgnoreSystemTexts)
                            {
                                continue;
                            }
                        }

                        if (!bIgnoreSystemTexts)
                        {
                            // The ID returned by AddLanguage, not the one read from the sheet, is
                            // what the Language element carries.
                            theId = displayAppl.Languages.AddLanguage(theId, theDesc);
                        }
                    }
                    
                    // Each selected language gets empty UserTexts and SystemTexts nodes, which
                    // _parseRow fills.
                    System.Xml.XmlElement lang = JALBERIO.Utilities.Xml.XmlUtility.AddNode(doc, langs, "Language");
                    allLanguages[i - ExcelLanguagesReport.HEADER_ROWS_NUMBER - 2] = lang;
                    JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, lang, "Id", theId);
                    JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, lang, "Description", theDesc);
                    JALBERIO.Utilities.Xml.XmlUtility.AddNode(doc, lang, "UserTexts");
                    JALBERIO.Utilities.Xml.XmlUtility.AddNode(doc, lang, "SystemTexts");
                }
            }

            // Because keys are contiguous from 1 in both parsers, every key from 4 to Count
            // exists.
            for (int j = ExcelLanguagesReport.HIDDEN_HEADER_ROWS + 1; j <= allRows.Count; j++)
            {
                String[] nextRow = allRows[j];
                for (int i = ExcelLanguagesReport.HEADER_ROWS_NUMBER + 2; i < ExcelLanguagesReport.COLUMNS_NUMBER; i++)
                {
                    System.Xml.XmlElement lang = allLanguages[i - ExcelLanguagesReport.HEADER_ROWS_NUMBER - 2];
                    if (lang != null)
                    {
                        _parseRow(doc, lang, nextRow, i, displayAppl);
                    }
                }
            }
            ApdDisplayApplicationParser ddap = new ApdDisplayApplicationParser(displayAppl.ControlApplication as DisplayControlApplication);
            ddap.ParseLanguages(disp, displayAppl);
            ddap.UpdateSystemTexts(disp, displayAppl);
            ddap.UpdateTextsOccurences(displayAppl);
        }

        /// <summary>
        /// Adds the text in column p of a row under the language element. Rows whose Type is
        /// exactly "User" become UserText and every other Type becomes SysText. Index 4, MaxLength,
        /// is not read.
        /// </summary>
        private void _parseRow(System.Xml.XmlDocument doc, System.Xml.XmlElement langEl, String[] row, int p, DisplayApplication displayAppl)
        {
            string type = row[0];
            string name = row[1];
            string capId = row[2];
            string swId = row[3];
            string theText = row[p];
            theText = displayAppl.Display.CharactersInfo.GetFlat(theText);
            if (type.Equals("User"))
            {
                var texts = langEl.GetElementsByTagName("UserTexts");
                System.Xml.XmlNode nextText = JALBERIO.Utilities.Xml.XmlUtility.AddNode(doc, texts[0], "UserText");
                JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "Id", name);
                JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "Text", theText);
                // CapId must be an integer, and an empty or non-numeric cell throws
                // FormatException. User rows are saved with CapId -1, so they normally get no
                // CapId or SwId attribute.
                int capID = int.Parse(capId);
                if (capID >= 0)
                {
                    JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "CapId", capId);
                    JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "SwId", swId);
                }
            }
            else
            {
                var texts = langEl.GetElementsByTagName("SystemTexts");
                System.Xml.XmlNode nextText = JALBERIO.Utilities.Xml.XmlUtility.AddNode(doc, texts[0], "SysText");
                // System rows carry their id in the SwId column, written here as FwId; the Id
                // column is not read for them.
                JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "FwId", swId);
                JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "Text", theText);
                int capID = int.Parse(capId);
                if (capID >= 0)
                {
                    JALBERIO.Utilities.Xml.XmlUtility.AddAttribute(doc, nextText, "CapId", capId);
                }
            }
        }

        /// <summary>
        /// Fills _rows and returns a map from language ID to description for the columns. System
        /// texts are paired across languages by list position i and user texts by their dictionary
        /// key; only user texts with Occurencies above zero get a row.
        /// </summary>
        private Dictionary<string, string> _buildLanguages(IApplicationLanguages languages)
        {
            IApplicationLanguage masterLanguage = languages.GetMasterLanguage();
            // The row count comes from ApplicationSystemTexts, while texts are read from
            // SystemTexts by index, so every language's SystemTexts needs at least that many
            // entries.
            int systemTextsRows = masterLanguage.ApplicationSystemTexts.Count;
            _rows = new List<RowData>();
            int i = 0;
            while (i < systemTextsRows)
            {
                IApplicationSystemText sysText = masterLanguage.SystemTexts[i];
                RowData rw = new RowData("System");
                // The master text is added first, so it is the first entry of Texts and lands in
                // the master column. RowData keeps the id, MaxLength, CapId and SwId of the last
                // language added.
                rw.AddText(masterLanguage.LanguageID, sysText.Id, sysText);
                foreach (IApplicationLanguage lang in languages)
                {
                    if (!lang.IsMaster)
                    {
                        IApplicationSystemText txt = lang.SystemTexts[i] as IApplicationSystemText;
                        rw.AddText(lang.LanguageID, txt.Id, txt);
                    }
                }
                _rows.Add(rw);
                i++;
            }

            foreach (KeyValuePair<int, IUserText> pair in masterLanguage.UserTexts)
            {
                if (pair.Value.Occurencies > 0)
                {
                    RowData rw = new RowData("User");
                    rw.AddText(masterLanguage.LanguageID, pair.Key, pair.Value);
                    foreach (IApplicationLanguage lang in languages)
                    {
                        if (!lang.IsMaster)
                        {
                            // Every other language must hold a text under the same key as the
                            // master text.
                            IUserText txt = lang.UserTexts[pair.Key];
                            rw.AddText(lang.LanguageID, pair.Key, txt);
                        }
                    }
                    _rows.Add(rw);
                }
            }
            Dictionary<string, string> langs = new Dictionary<string, string>();
            foreach (IApplicationLanguage lang in languages)
            {
                // Language IDs must be distinct, because Add throws on a repeated key.
                langs.Add(lang.LanguageID, lang.Description);
            }
            
            // Add empty columns
            for (int i2 = langs.Count; i2 < ExcelLanguagesReport.LANGUAGES_NUM; i2++)
            {
                // Placeholder keys are the numbers from the current count up to LANGUAGES_NUM - 1.
                // When no language has such an ID, the ID row shows -1 and the y/n row shows "n".
                langs.Add(i2.ToString(), "Language" + i2);
            }
            return langs;
        }

        /// <summary>
        /// Writes the rows in the order the parsers expect: six instruction rows, the header row,
        /// the hidden ID row, the y/n row, then one row per entry in _rows.
        /// </summary>
        private void _buildLanguagesFile(string filename, DisplayApplication displayAppl, Dictionary<string,string> langs)
        {
            IApplicationLanguage masterLanguage = displayAppl.Languages.GetMasterLanguage();
            FileInfo file = new FileInfo(filename);
            // CreateText creates or overwrites the file and writes UTF-8.
            StreamWriter outputFile = file.CreateText();

            _buildHeader(outputFile);
            _buildInstructions(outputFile, masterLanguage);
            _buildColumnsHeaders(outputFile, masterLanguage, langs);
            _buildLanguages(outputFile, masterLanguage, langs, displayAppl);

            for (int i = 0; i < _rows.Count; i++)
            {
                RowData nextRow = _rows[i];
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_HEADER);
                // Texts are written with XML escaping, so "<" or "&" in a text keeps the XML
                // valid; the string fallback parser handles files that still fail to load.
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + nextRow.Type + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + nextRow.ID + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + nextRow.CapId + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + nextRow.SwId + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);

                // MaxLength is shown to the translator; loading does not read it back.
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + nextRow.MaxLength + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);

                foreach (KeyValuePair<string, IUserText> text in nextRow.Texts)
                {
                    string theText = System.Security.SecurityElement.Escape(text.Value.Text);
                    outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + theText + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                }
                // Pads each row to COLUMNS_NUMBER cells: five fixed cells plus Texts.Count text
                // cells, so 3 languages give 8 cells and two empty ones.
                for (int j = ExcelLanguagesReport.HEADER_ROWS_NUMBER + 1 + nextRow.Texts.Count; j < ExcelLanguagesReport.COLUMNS_NUMBER; j++)
                {
                    outputFile.WriteLine("<Cell><Data ss:Type=\"String\"></Data></Cell>");
                }
                outputFile.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
            }
            _buildFooter(outputFile);
            outputFile.Close();
        }



        /// <summary>
        /// Writes the workbook root, three styles and the table start with column formats: columns
        /// 1 to 4 hidden and grey, 5 and 6 grey, 7 to 10 plain.
        /// </summary>
        private void _buildHeader(StreamWriter s)
        {
            s.WriteLine("<?xml version=\"1.0\"?>");
            s.WriteLine("<?mso-application progid=\"Excel.Sheet\"?>");
            s.WriteLine("<Workbook xmlns=\"urn:schemas-microsoft-com:office:spreadsheet\" ");
            s.WriteLine("xmlns:o=\"urn:schemas-microsoft-com:office:office\" ");
            s.WriteLine("xmlns:x=\"urn:schemas-microsoft-com:office:excel\" ");
            s.WriteLine("xmlns:ss=\"urn:schemas-microsoft-com:office:spreadsheet\" ");
            s.WriteLine("xmlns:html=\"http://www.w3.org/TR/REC-html40\">");

            s.WriteLine("<OfficeDocumentSettings xmlns=\"urn:schemas-microsoft-com:office:office\">");
            s.WriteLine("<DownloadComponents/>");
            s.WriteLine("</OfficeDocumentSettings>");
            s.WriteLine("<ExcelWorkbook xmlns=\"urn:schemas-microsoft-com:office:excel\">");
            s.WriteLine("</ExcelWorkbook>");
            s.WriteLine("<Styles>");
            s.WriteLine("<Style ss:ID=\"Blocked\">");
            s.WriteLine("<Interior ss:Color=\"#C0C0C0\" ss:Pattern=\"Solid\"/>");
            s.WriteLine("</Style>");
            s.WriteLine("<Style ss:ID=\"Default\"/>");
            s.WriteLine("<Style ss:ID=\"BoldAndUnderline\">");
            s.WriteLine("<Font x:Family=\"Swiss\" ss:Bold=\"1\" ss:Underline=\"Single\"/>");
            s.WriteLine("</Style>");
            s.WriteLine("</Styles>");

            s.WriteLine("<Worksheet ss:Name=\"Display Languages\">");
            s.WriteLine("<Table ss:ExpandedColumnCount=\"" + ExcelLanguagesReport.COLUMNS_NUMBER + "\" x:FullColumns=\"1\" x:FullRows=\"1\" ss:DefaultColumnWidth=\"50\" ");
            s.WriteLine("ss:DefaultRowHeight=\"12\">");

            // ss:Span counts the extra columns that share the format, so Index 1 with Span 3
            // covers columns 1 to 4, and Index 5 with Span 1 covers 5 and 6.
            s.WriteLine("<Column ss:Index=\"1\" ss:Width=\"50\" ss:StyleID=\"Blocked\" ss:Hidden=\"1\" ss:Span=\"3\"/>");
            s.WriteLine("<Column ss:Index=\"5\" ss:Width=\"150\" ss:StyleID=\"Blocked\" ss:Span=\"1\"/>");
            s.WriteLine("<Column ss:Index=\"7\" ss:Width=\"150\" ss:StyleID=\"Default\" ss:Span=\"3\"/>");
        }

        /// <summary>
        /// Closes the table with the same "&lt;/Table&gt;" marker the string parser cuts at, then
        /// closes the worksheet and the workbook.
        /// </summary>
        private void _buildFooter(StreamWriter s)
        {
            s.WriteLine(ExcelLanguagesReport.DEFAULT_TABLE_FOOTER);
            s.WriteLine("<WorksheetOptions xmlns=\"urn:schemas-microsoft-com:office:excel\">");
            s.WriteLine("<Panes><Pane><Number>1</Number><ActiveRow>1</ActiveRow></Pane></Panes>");
            s.WriteLine("</WorksheetOptions>");
            s.WriteLine("</Worksheet>");
            s.WriteLine("</Workbook>");
        }
        /// <summary>
        /// Writes exactly six rows, the number both parsers skip. Each row has a left cell merged
        /// over columns 1 to 4 (MergeAcross 3) and a right cell over columns 5 to 10 (MergeAcross
        /// 5).
        /// </summary>
        private void _buildInstructions(StreamWriter s, IApplicationLanguage masterLanguage)
        {
            string theCell = "<Cell ss:MergeAcross=\"" + (ExcelLanguagesReport.HEADER_ROWS_NUMBER - 1) + "\"><Data ss:Type=\"String\">";
            string rightCell = "<Cell ss:MergeAcross=\"" + (ExcelLanguagesReport.COLUMNS_NUMBER - ExcelLanguagesReport.HEADER_ROWS_NUMBER - 1) + "\"><Data ss:Type=\"String\">";
            s.WriteLine(ExcelLanguagesReport.BOLD_ROW_HEADER);
            s.WriteLine(theCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            s.WriteLine(rightCell + "Languages Report Instructions</Data></Cell>");
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);

            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_HEADER);
            s.WriteLine(theCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            s.WriteLine(rightCell + "1-Gray cells must not be modified</Data></Cell>");
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);

            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_HEADER);
            s.WriteLine(theCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            s.WriteLine(rightCell + "2-To add a Language, write 'y' in place of 'n' in the row below the Language Description (Language Description can be modified)</Data></Cell>");
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);

            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_HEADER);
            s.WriteLine(theCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            s.WriteLine(rightCell + "3-When translating texts, please do not exceed the text MaxLength</Data></Cell>");
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);

            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_HEADER);
            s.WriteLine(theCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            s.WriteLine(rightCell + "4-Close the Report file before importing it in the Display Plug-in</Data></Cell>");
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);

            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_HEADER);
            s.WriteLine(theCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            // The sixth row holds two empty cells but still counts among the six skipped rows.
            s.WriteLine(rightCell + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
        }
        /// <summary>
        /// Header row: five fixed titles, the master description, then the other descriptions in
        /// langs order with the master skipped; loading reads the descriptions back from this row.
        /// </summary>
        private void _buildColumnsHeaders(StreamWriter s, IApplicationLanguage masterLanguage, Dictionary<string, string> langs)
        {
            s.WriteLine(ExcelLanguagesReport.BOLD_ROW_HEADER);
            s.WriteLine("<Cell><Data ss:Type=\"String\">Type</Data></Cell>");
            s.WriteLine("<Cell><Data ss:Type=\"String\">Id</Data></Cell>");
            s.WriteLine("<Cell><Data ss:Type=\"String\">CapId</Data></Cell>");
            s.WriteLine("<Cell><Data ss:Type=\"String\">SwId</Data></Cell>");
            s.WriteLine("<Cell><Data ss:Type=\"String\">MaxLength</Data></Cell>");

            // Descriptions are escaped here, while the ID cells of the next row are written as
            // they are.
            s.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + System.Security.SecurityElement.Escape(masterLanguage.Description) + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);

            foreach (KeyValuePair<string, string> lang in langs)
            {
                if (!lang.Key.Equals(masterLanguage.LanguageID))
                {
                    s.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + System.Security.SecurityElement.Escape(lang.Value) + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                }
            }
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
        }
        /// <summary>
        /// Writes the hidden ID row and the y/n row, each with five empty leading cells so that the
        /// values line up with the language columns.
        /// </summary>
        private void _buildLanguages(StreamWriter s, IApplicationLanguage masterLanguage, Dictionary<string, string> langs, DisplayApplication displayAppl)
        {
            s.WriteLine("<Row ss:StyleID=\"BoldAndUnderline\" ss:Hidden=\"1\">");
            for (int i = 0; i < ExcelLanguagesReport.HEADER_ROWS_NUMBER + 1; i++)
            {
                s.WriteLine("<Cell><Data ss:Type=\"String\"></Data></Cell>");
            }
            // The master ID is never read back, because loading starts at index 6.
            s.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + masterLanguage.LanguageID + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
            foreach (KeyValuePair<string, string> lang in langs)
            {
                string theLangId = lang.Key;
                if (!theLangId.Equals(masterLanguage.LanguageID))
                {
                    if (!displayAppl.Languages.ContainsLanguage(theLangId))
                    {
                        // Placeholder columns get -1. Loading treats -1 as a new language unless
                        // an existing language has the same description.
                        theLangId = "-1";
                    }
                    s.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + theLangId + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                }
            }
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
            s.WriteLine(ExcelLanguagesReport.BOLD_ROW_HEADER);                // Second row
            for (int i = 0; i < ExcelLanguagesReport.HEADER_ROWS_NUMBER + 1; i++)
            {
                s.WriteLine("<Cell><Data ss:Type=\"String\"></Data></Cell>");
            }
            // The master column always shows y; loading does not read index 5.
            s.WriteLine("<Cell><Data ss:Type=\"String\">y</Data></Cell>");
            foreach (KeyValuePair<string, string> lang in langs)
            {
                if (!lang.Key.Equals(masterLanguage.LanguageID))
                {
                    string langValue = "n";
                    // Existing languages get y and placeholders n; changing n to y in the sheet
                    // makes loading create that language.
                    if (displayAppl.Languages.ContainsLanguage(lang.Key))
                    {
                        langValue = "y";
                    }
                    s.WriteLine(ExcelLanguagesReport.DEFAULT_CELL_HEADER + langValue + ExcelLanguagesReport.DEFAULT_CELL_FOOTER);
                }
            }
            s.WriteLine(ExcelLanguagesReport.DEFAULT_ROW_FOOTER);
        }
    }
}
