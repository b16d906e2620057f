using System;
using Word = Microsoft.Office.Interop.Word;

namespace JALBERIO.FX.WordComponent
{
    #region Word.WdBaselineAlignment (Enumaration)

    /**
     * Object whicf provide official value of the 
     * Microsoft Word.WdBaselineAlignment Enumeration
     */
    public enum WdBaselineAlignment
    {
        /** 
          *  Aligns the baseline of the largest text with the bottom of the line
          *
          */ 
        Auto = 0,

        /** 
          *  Aligns the top of the largest text in the line with the top of the line.
          *
          */ 
        Top = 1,

        /** 
          * Aligns the vertical midpoint of the tallest characters on the baseline with the vertical midpoint of the line.
          *
          */ 
        Center = 2,

        /** 
          * Aligns the baseline of all text with the baseline of the largest text in the line
          *
          */ 
        Baseline = 3,
    }
    #endregion
    #region Word.WdAlignment (Enumeration)

    /**
     * Object whicf provide official value of the 
     * Microsoft Word.WdAlignment Enumeration
     */
    public enum WdAlignment
    {
        /** 
          * Aligns text on the left margin
          *
          */ 
        Left = 0,

        /** 
          * Aligns text between the left and right margins, moving away from the left and right margins equally. 
          *
          */ 
        Center = 1,

        /** 
          * Aligns text on the right margin
          *
          */ 
        Right = 2,

        /** 
          * Stretches all lines except the last line of a paragraph so that text fills the space between the left and right indents. 
          * If the last line of a paragraph contains only one or a few words, they are aligned on the left. 
          *
          */ 
        Justify = 3,
    }
    #endregion

    /** 
      *  This class manages the Microsoft.Word object Range
      *  
      */ 
    public class WordRange
    {
        /** 
          *  Microoft.Word object Range
          *  
          */ 
        private Word.Range _range;

        /** 
          *  Alignement of the range
          *  
          */ 
        private WdAlignment _wdAlignment;

        /** 
          *  Baseline alignment of the range
          *  
          */ 
        private WdBaselineAlignment _wdBaselineAlignment;

        /** 
          *  Internal instructions managing the Microsoft.Word object Range
          *  
          */ 
        internal WordRange(Word.Cell wordCell)
        {
            // Covers the whole cell content, including the end-of-cell mark.
            _range = wordCell.Range;
        }

        /** 
          *  Internal instructions managing the Microsoft.Word object Range
          *  
          *  @param wordDocument: Object  Microsoft.Word referreing the current document
          *  @param start: index where will start the range
          *  @param end: index where will stop the range
          */ 
        internal WordRange(Word.Document wordDocument, int start, int end)
        {
            object rangeStart = start;
            object rangeEnd = end;
            // The range is fixed at creation; later edits before it can shift which text it
            // covers.
            _range = wordDocument.Range(ref rangeStart, ref rangeEnd);
        }

        /** 
          *  Internal instructions managing the Microsoft.Word object Range
          *  
          */ 
        internal Word.Range GetRange()
        {
            return _range;
        }

        /** 
          *  Public instructions to get the alignment value
          *  
          */ 
        public WdAlignment Alignment
        {
            set
            {
                // The value is cached for the getter; Word's own alignment is not read back.
                _wdAlignment = value;
                switch (_wdAlignment)
                {
                    case WdAlignment.Center:
                        _range.ParagraphFormat.Alignment = Word.WdParagraphAlignment.wdAlignParagraphCenter;
                        break;

                    case WdAlignment.Right:
                        _range.ParagraphFormat.Alignment = Word.WdParagraphAlignment.wdAlignParagraphRight;
                        break;

                    case WdAlignment.Justify:
                        _range.ParagraphFormat.Alignment = Word.WdParagraphAlignment.wdAlignParagraphJustify;
                        break;

                    case WdAlignment.Left:
                    // Any value outside the enum falls back to left alignment.
                    default:
                        _range.ParagraphFormat.Alignment = Word.WdParagraphAlignment.wdAlignParagraphLeft;
                        break;

                };
            }
            get
            {
                return _wdAlignment;
            }
        }

        /** 
          *  Public instructions to get the baseline alignment value
          *  
          */ 
        public WdBaselineAlignment BaselineAlignment
        {
            set
            {
                // The value is cached for the getter; Word's own baseline alignment is not read
                // back.
                _wdBaselineAlignment = value;
                switch (_wdBaselineAlignment)
                {
                    case WdBaselineAlignment.Center:
                        _range.ParagraphFormat.BaseLineAlignment = Word.WdBaselineAlignment.wdBaselineAlignCenter;
                        break;

                    case WdBaselineAlignment.Top:
                        _range.ParagraphFormat.BaseLineAlignment = Word.WdBaselineAlignment.wdBaselineAlignTop;
                        break;

                    case WdBaselineAlignment.Baseline:
                        _range.ParagraphFormat.BaseLineAlignment = Word.WdBaselineAlignment.wdBaselineAlignBaseline;
                        break;

                    case WdBaselineAlignment.Auto:
                    // Any value outside the enum falls back to auto.
                    default:
                        _range.ParagraphFormat.BaseLineAlignment = Word.WdBaselineAlignment.wdBaselineAlignAuto;
                        break;

                };
            }
            get
            {
                return _wdBaselineAlignment;
            }
        }

        /** 
          *  Public instructions to get the text of the range
          *  
          */ 
        public string Text
        {
            set
            {
                // Setting Text replaces the whole range content; for a cell range the end-of-cell
                // mark is kept by Word.
                _range.Text = value;
                // Move to the next line
                _range.Application.Selection.GoToNext(Word.WdGoToItem.wdGoToLine);
            }
            get
            {
                return _range.Text;
            }
        }
    }
}
