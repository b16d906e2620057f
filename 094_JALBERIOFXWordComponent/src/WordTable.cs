using System;
using Word = Microsoft.Office.Interop.Word;
using JALBERIO.FX.WordComponent.Exception;

namespace JALBERIO.FX.WordComponent
{
    /** 
      *  This class manages the Microsoft.Word object Table
      *  
      */ 
    public class WordTable
    {
        /** 
          *  Microsoft.Word object Table
          *  
          */ 
        private Word.Table _currentTable;

        /** 
          *  Internal insructions called by objects from this lib
          *  This constructor is used to create a new table in Microsoft Word
          *  
          * @param wordDocument: Microsoft Word object document
          * @param row: Number pf Row in the table
          * @param column: Number of Column in the table
          */ 
        internal WordTable(Word.Document wordDocument, int row, int column)
        {
            // wdWord9TableBehavior gives the table borders, and wdAutoFitWindow sizes its columns
            // to the page width.
            object defaultBehaviour = Word.WdDefaultTableBehavior.wdWord9TableBehavior;
            object autoFitBehaviour = Word.WdAutoFitBehavior.wdAutoFitWindow;

            // This clamped value is never passed to Tables.Add; the table is always placed at
            // Selection.Range.
            object range = wordDocument.Application.Selection.End;
            if ((int)range < 0)
                range = 0;

            _currentTable = wordDocument.Tables.Add(
                wordDocument.Application.Selection.Range,
                row,
                column,
                ref defaultBehaviour,
                ref autoFitBehaviour);
        }

        /** 
          *  Internal insructions called by objects from this lib
          *  
          */ 
        internal Word.Table GetTable()
        {
            return _currentTable;
        }

        /** 
          *  Public instructions to get a cell identified by the row and column values
          *  
          * @param row: Index of the Row
          * @param column: Index of the column
          */ 
        public WordCell Cell(int row, int column)
        {
            // A new wrapper is built on each call; row and column are 1-based Word indexes, and a
            // cell outside the table makes Word throw.
            return new WordCell(_currentTable, row, column);
        }

        /** 
          *  Public instructions to add one line in the current table
          *  
          */ 
        public void InsertRow()
        {
            object nb = 1;
            // Adds one row at the Word selection, not at a given row of this table, so the cursor
            // must be inside the table first.
            _currentTable.Application.Selection.InsertRows(ref nb);
        }

        /** 
          *  Public instructions to get the number of row
          *  
          */ 
        public int GetRowCount()
        {
            return _currentTable.Rows.Count;
        }

        /** 
          *  Public instructions to get the number of column
          *  
          */ 
        public int GetColumnCount()
        {
            return _currentTable.Columns.Count;
        }

        /** 
          *  Public instructions to set the width of a column
          * 
          * @param column: Index of the column
          * @param width: New width value
          */ 
        public void SetColumWidth(int column, float width)
        {
            try
            {
                // Any failure, including a bad column index, is reported as CellWidthTooSmall.
                _currentTable.Columns.Item(column).Width = width;
            }
            catch (System.Exception)
            {
                throw new WordException(WordException.eWordExceptionType.CellWidthTooSmall);
            }
        }

        /** 
          *  Public instructions to set the height of a row
          * 
          * @param row: Index of the row
          * @param height: New height value
          */ 
        public void SetRowHeight(int row, float height)
        {
            try
            {
                // Any failure, including a bad row index, is reported as RowHeightTooSmall.
                _currentTable.Rows.Item(row).Height = height;
            }
            catch (System.Exception)
            {
                throw new WordException(WordException.eWordExceptionType.RowHeightTooSmall);
            }
        }
    }
}
