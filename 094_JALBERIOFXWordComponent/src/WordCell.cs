using System;
using Word = Microsoft.Office.Interop.Word;

namespace JALBERIO.FX.WordComponent
{
    /**
     * This class manages the Microsoft.Word object Cell
     */
    public class WordCell
    {
        /**
         * Microsoft.Word object Cell
         */
        private Word.Cell _currentCell;

        /** 
          *  Background color of the cell
          *  
          */
        private System.Drawing.Color _backgroundColor = System.Drawing.Color.White;

        /** 
          *  Text color of the cell
          *  
          */
        private System.Drawing.Color _foreColor = System.Drawing.Color.Black;

        /** 
          *  Internal instructions managing the Microsoft.Word object Cell
          *  
          */
        internal WordCell(Word.Table wordTable, int row, int column)
        {
            // Row and column are 1-based; Word throws for a position outside the table.
            _currentCell = wordTable.Cell(row, column);
        }

        /** 
          *  Public instructions to get the Range(inside the cell)
          *  
          */
        public WordRange Range
        {
            get
            {
                // A new range wrapper is returned on each read, so alignment cached in an earlier
                // one is not carried over.
                return new WordRange(_currentCell);
            }
        }

        /** 
          *  Public instructions to get the background color value
          *  
          */
        public System.Drawing.Color BackgroundColor
        {
            set
            {
                _backgroundColor = value;
                // ToWin32 gives the 0x00BBGGRR layout that WdColor uses, so the cast keeps the
                // colour; the getter returns the cached value.
                _currentCell.Shading.BackgroundPatternColor =
                    (Word.WdColor)System.Drawing.ColorTranslator.ToWin32(_backgroundColor);
            }
            get
            {
                return _backgroundColor;
            }
        }

        /** 
          *  Public instructions to get the color value of the text
          *  
          */
        public System.Drawing.Color TextColor
        {
            set
            {
                _foreColor = value;
                // Colours all text currently in the cell; text added to the cell later may not
                // take this colour.
                _currentCell.Range.Font.Color =
                    (Word.WdColor)System.Drawing.ColorTranslator.ToWin32(_foreColor);
            }
            get
            {
                return _foreColor;
            }
        }
    }
}
