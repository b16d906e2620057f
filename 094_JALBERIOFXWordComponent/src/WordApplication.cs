using System;
using Word = Microsoft.Office.Interop.Word;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using JALBERIO.FX.WordComponent.Exception;

namespace JALBERIO.FX.WordComponent
{
    /** 
      *  This class manages the Microsoft.Word Application
      *  
      */
    public class WordApplication
    {
        /** 
          *  Microsoft.Word Application
          *  
          */
        private Word.ApplicationClass _wordApplication;

        /** 
          *  Object associated to _currentDocument provided by Microsoft.Word
          *  
          */
        private WordDocument _currentDocument;

        /** 
          *  Current opened Table in _currentDocument
          *  
          */
        private WordTable _currentTable;

        /** 
          *  ProgressBarForm
          *  
          */
        private ProgressForm _progressForm = null;

        /** 
          *  Generic parameter used in the Microsoft.Word object implementation
          *  
          */
        private object _missingValue = System.Type.Missing;


        /** 
          *  Default constructor.
          *  Check if the Microsoft.Word is installed an throw an exception in the constructor 
          *  if otherwise by the way link the object grouping Microsoft.Word with the C# DLL WordComponent
          *  
          *  
          */
        public WordApplication()
        {
            // Any failure to start the Word automation object is reported as WordNotInstalled, so
            // the original exception and its cause are not passed on.
            try
            {
                _wordApplication = new Word.ApplicationClass();
            }
            catch (System.Exception)
            {
                // Every public method that checks _wordApplication throws this same type, so
                // callers can handle one exception for a missing Word.
                throw new WordException(WordException.eWordExceptionType.WordNotInstalled);
            }
        }
        #region Method and Property
        /** 
          *  Public property to get the current document 
          *  
          *  
          */
        public WordDocument CurrentDocument
        {
            get
            {
                // Null until CreateDocument has run; CreateTable relies on this to throw
                // NoCurrentDocument.
                return _currentDocument;
            }
        }

        /** 
          *  Move the cursor to position 0  
          *  This instruction permit to go to a page different than the current one
          *  to be mostly use to create the header of the document
          *  
          */
        public void MoveHome()
        {
            if (_wordApplication == null)
                throw new WordException(WordException.eWordExceptionType.WordNotInstalled);
            // Setting both Start and End to 0 collapses the selection to an insertion point before
            // the first character of the main document.
            _wordApplication.Selection.Start = 0;
            _wordApplication.Selection.End = 0;
        }

        /** 
          *  Move the cursor to the specified page 
          *  This instruction permit to go to a page different than the current 
          *  to be mostly use to create the footer of the document for eaxmple.
            
          *  @param page: Page number
          *  
          */
        public void MovePage(int page)
        {
            if (_wordApplication == null)
                throw new WordException(WordException.eWordExceptionType.WordNotInstalled);
            object gotoWhat = Word.WdGoToItem.wdGoToPage;
            object goToDirection = Word.WdGoToDirection.wdGoToAbsolute;
            object goToIndex = page;
            object goToTarget = _missingValue;

            // GoTo is called with wdGoToAbsolute, so the target page number is counted from the
            // start of the document.
            MoveHome();
            _wordApplication.Selection.GoTo(ref gotoWhat, ref goToDirection, ref goToIndex, ref goToTarget);
        }

        /** 
          *  Move the cursor at the end of the document 
          * 
          */
        public void MoveEnd()
        {
            if (_wordApplication == null)
                throw new WordException(WordException.eWordExceptionType.WordNotInstalled);
            // The selection is collapsed to an insertion point at the end of the main document.
            object unit = Word.WdUnits.wdStory;
            object extend = Word.WdMovementType.wdMove;
            _wordApplication.Selection.EndKey(ref unit, ref extend);
        }

        /** 
          *  Create the document 
          * 
          * @param filename: Path and filename of the document
          *  
          */
        public WordDocument CreateDocument(string filename)
        {
            if (_wordApplication == null)
                throw new WordException(WordException.eWordExceptionType.WordNotInstalled);
            // Each call replaces the current document; the previous WordDocument is not closed
            // here and later tables go into the new one.
            _currentDocument = new WordDocument(_wordApplication, filename);
            return _currentDocument;
        }

        /** 
          *  Create a table in the current document 
          * 
          * @param row: Number of row in the table
          * @param column: Number of column in the table
          *  
          */
        public WordTable CreateTable(int row, int column)
        {
            if (_wordApplication == null)
                throw new WordException(WordException.eWordExceptionType.WordNotInstalled);

            else if (_currentDocument == null)
                throw new WordException(WordException.eWordExceptionType.NoCurrentDocument);
            // The table is inserted at the current selection of the Word application, so the
            // cursor position chosen before this call decides where it lands.
            _currentTable = new WordTable(_currentDocument.GetDocument(), row, column);
            return _currentTable;
        }

        /** 
          *  Close the document opened in Microsoft.Word and release the term _wordApplication 
          * 
          */
        public void Quit()
        {

            object saveChangeWhenQUit = Word.WdSaveOptions.wdSaveChanges;
            object missingValue = System.Type.Missing;
            // wdSaveChanges saves every open document without prompting before Word exits.
            _wordApplication.Quit(ref saveChangeWhenQUit, ref missingValue, ref missingValue);
            // Releases the interop reference so the Word process can end; the object must not be
            // used after Quit. Only a COM object holds such a reference.
            if (Marshal.IsComObject(_wordApplication))
                Marshal.ReleaseComObject(_wordApplication);
        }

        /** 
          *  Show the form ProgressForm 
          * 
          */
        public void ShowProgressBar()
        {
            // A new form is created on each call; a form shown earlier stays open unless
            // HideProgressBar closed it first.
            _progressForm = new ProgressForm();
            _progressForm.Show();
            // Refresh forces a repaint at once, because the Word calls that follow block the UI
            // thread and no messages are pumped.
            _progressForm.Refresh();
        }

        /** 
          *  Change the percentage value
          * 
          * @param percentage: New percentage to set to the progress bar
          * 
          */
        public void SetPercentage(int percentage)
        {
            // Calls before ShowProgressBar are ignored, so progress can be reported whether or not
            // the window is shown.
            if (_progressForm != null)
            {
                _progressForm.SetPercentage(percentage);
                _progressForm.Refresh();
            }
        }

        /** 
          *  Close the form ProgressForm 
          * 
          */
        public void HideProgressBar()
        {
            // The reference is kept after Close, so SetPercentage afterwards still targets the
            // closed form.
            if (_progressForm != null)
                _progressForm.Close();
        }
        #endregion
    }
}
