using System;
using Word = Microsoft.Office.Interop.Word;
using System.Windows.Forms;

namespace JALBERIO.FX.WordComponent
{
    /** 
      *  This class manages the Microsoft.Word object Document
      *  
      */ 
    public class WordDocument
    {
        /** 
          *  Microsoft.Word oject Document
          *  
          */ 
        private Word.Document _currentDocument;

        /** 
          *  Background color of the image
          *  
          */ 
        private System.Drawing.Color _backgroundColor = System.Drawing.Color.White;

        /** 
          *  Text color of the image
          *  
          */ 
        private System.Drawing.Color _foreColor = System.Drawing.Color.Black;

        /** 
          *  Internal instructions to create a document 
          *  
          * @param wordApplication: Microsoft.Word object Document
          * @param filename: Path and filename of the document
          * 
          */ 
        internal WordDocument(Word.Application wordApplication, string filename)
        {
            object blank = System.Type.Missing;
            // Despite its name, this holds the page-number field type inserted after "Page " in
            // the footer.
            object fileType = Word.WdFieldType.wdFieldPage;
            object noOfPages = Word.WdFieldType.wdFieldNumPages;
            object textFrom = "Filename and path";
            // Not passed to any call in this constructor.
            object boolFalse = true;
            object destPath = filename;

            // Clear Clipboard 
            Clipboard.Clear();

            // create the document 

            _currentDocument = wordApplication.Documents.Add(ref blank, ref blank, ref blank, ref blank);

            // The document is saved to filename at once, before the header and footer are built,
            // so later Save calls write to this path.
            _currentDocument.SaveAs(
                ref destPath, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank, 
                ref blank);

            // The logo goes through the system clipboard because the header is filled with
            // Selection.Paste; any clipboard content the user had is replaced.
            Clipboard.SetImage(
                ImageResource.JALBERIO_Header);

            // Set window options for header/footer, page layout
            if (_currentDocument.ActiveWindow.View.SplitSpecial !=
                Word.WdSpecialPane.wdPaneNone)
                _currentDocument.ActiveWindow.Panes.Item(2).Close();


            // Headers and footers are only editable in print layout, so normal and outline views
            // are switched before SeekView is used.
            if (_currentDocument.ActiveWindow.ActivePane.View.Type ==
                Word.WdViewType.wdNormalView
                ||
                _currentDocument.ActiveWindow.ActivePane.View.Type ==
                Word.WdViewType.wdOutlineView)
                _currentDocument.ActiveWindow.ActivePane.View.Type =
                    Word.WdViewType.wdPrintView;


            // Goto the header
            _currentDocument.ActiveWindow.ActivePane.View.SeekView =
                Word.WdSeekView.wdSeekCurrentPageHeader;

            // Pastes the clipboard logo into the header of the current page.
            wordApplication.Selection.Paste();

            // Goto the footer
            _currentDocument.ActiveWindow.ActivePane.View.SeekView =
                Word.WdSeekView.wdSeekCurrentPageFooter;

            // The footer font is set before typing so the path, "Page" and the fields all take
            // Verdana 8.
            wordApplication.Selection.Font.Name = "Verdana";
            wordApplication.Selection.Font.Size = 8;

            // The footer reads "<filename>\t\tPage X of Y"; the two tabs push the page text to the
            // right tab stop.
            wordApplication.Selection.TypeText(filename);
            wordApplication.Selection.TypeText("\t\t");
            wordApplication.Selection.TypeText("Page ");
            wordApplication.Selection.Fields.Add(
                wordApplication.Selection.Range,
                ref fileType,
                ref blank,
                ref blank);
            wordApplication.Selection.TypeText(" of ");
            wordApplication.Selection.Fields.Add(
                wordApplication.Selection.Range,
                ref noOfPages,
                ref blank,
                ref blank);

            // Return to the main document
            _currentDocument.ActiveWindow.ActivePane.View.SeekView =
                Word.WdSeekView.wdSeekMainDocument;

            // Starts the body with an empty paragraph, then sets the default body font Verdana 9,
            // not bold, not italic.
            InsertNewLine();

            wordApplication.Selection.Font.Name = "Verdana";
            wordApplication.Selection.Font.Size = 9;
            // Word stores Bold and Italic as integers; Convert.ToInt32(false) gives 0, which turns
            // them off.
            wordApplication.Selection.Font.Bold = Convert.ToInt32(false);
            wordApplication.Selection.Font.Italic = Convert.ToInt32(false);
        }

        /** 
          *  Internal instructions managing the Microsoft.Word object Document
          *  
          */ 
        internal Word.Document GetDocument()
        {
            return _currentDocument;
        }

        /** 
          *  Public instructions to create a WordRange(our copy object) 
          *  corresponding to the microsoft.Word object Range
          *  
          * @params start: index where will start the range
          * @params end: index where will end the range
          * 
          */ 
        public WordRange Range(int start, int end)
        {
            // Start and end are character positions in the main document; start 0 and end 10 cover
            // the first ten characters.
            return new WordRange(_currentDocument, start, end);
        }

        /** 
          *  Public instructions to get the font name
          *  
          */ 
        public string FontName
        {
            set
            {
                // These font properties act on the Word selection, not on a fixed range, so they
                // affect text typed after the current cursor.
                _currentDocument.Application.Selection.Font.Name = value;
            }
            get
            {
                return _currentDocument.Application.Selection.Font.Name;
            }
        }

        /** 
          *  Public instructions to get the font size
          *  
          */ 
        public float FontSize
        {
            set
            {
                _currentDocument.Application.Selection.Font.Size = value;
            }
            get
            {
                return _currentDocument.Application.Selection.Font.Size;
            }
        }

        /** 
          *  Public instructions to get the font bold value
          *  
          */ 
        public int FontBold
        {
            set
            {
                // Word uses 0 for off and a non-zero value for on.
                _currentDocument.Application.Selection.Font.Bold = value;
            }
            get
            {
                return _currentDocument.Application.Selection.Font.Bold;
            }
        }

        /** 
          *  Public instructions to get the font italic value
          *  
          */ 
        public int FontItalic
        {
            set
            {
                _currentDocument.Application.Selection.Font.Italic = value;
            }
            get
            {
                return _currentDocument.Application.Selection.Font.Italic;
            }
        }

        /** 
          *  Save the document
          *  
          */ 
        public void Save()
        {
            _currentDocument.Save();
        }

        /** 
          *  Close the document
          *  
          */ 
        public void Close()
        {
            object missingValue = System.Type.Missing;
            object saveChangeWhenQUit = Word.WdSaveOptions.wdSaveChanges;
            // Changes are saved without prompting when the document is closed.
            _currentDocument.Close(
                ref saveChangeWhenQUit,
                ref missingValue,
                ref missingValue);
        }

        /** 
          *  Add a new line in the current file
          *  
          */ 
        public void InsertNewLine()
        {
            _currentDocument.Application.Selection.TypeParagraph();
        }

        /** 
          *  Write text in the current document 
          *  
          *  @text: Text to write
          */ 
        public void InsertText(string text)
        {
            _currentDocument.Application.Selection.TypeText(text);
        }

        /** 
          *  Back ground color of the document
          *  
          */ 
        public System.Drawing.Color BackgroundColor
        {
            set
            {
                _backgroundColor = value;
                // ToWin32 gives a 0x00BBGGRR value, the same byte order that WdColor expects, so
                // the cast keeps the colour; for example, pure red becomes 0x0000FF.
                _currentDocument.Application.Selection.Shading.BackgroundPatternColor =
                    (Word.WdColor)System.Drawing.ColorTranslator.ToWin32(_backgroundColor);
            }
            get
            {
                // Returns the last value set through this object, not the shading read back from
                // Word.
                return _backgroundColor;
            }
        }

        /** 
          *  Text color of the document
          *  
          */ 
        public System.Drawing.Color TextColor
        {
            set
            {
                _foreColor = value;
                _currentDocument.Application.Selection.Font.Color =
                    (Word.WdColor)System.Drawing.ColorTranslator.ToWin32(_foreColor);
            }
            get
            {
                return _foreColor;
            }
        }

    }
}
