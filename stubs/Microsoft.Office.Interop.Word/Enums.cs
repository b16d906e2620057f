// Stand-in for Microsoft Word's interop (Microsoft.Office.Interop.Word): the enumerations the callers use, with Word's values.
namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// Each enum holds only a few of Word's members; casting any other Word value gives an unnamed
    /// number.
    /// </summary>
    public enum WdGoToItem { wdGoToPage = 1, wdGoToLine = 3 }

    public enum WdGoToDirection { wdGoToAbsolute = 1, wdGoToNext = 2 }

    public enum WdUnits { wdStory = 6 }

    public enum WdMovementType { wdMove = 0, wdExtend = 1 }

    public enum WdSaveOptions { wdPromptToSaveChanges = -2, wdSaveChanges = -1, wdDoNotSaveChanges = 0 }

    public enum WdFieldType { wdFieldNumPages = 26, wdFieldPage = 33 }

    public enum WdSpecialPane { wdPaneNone = 0 }

    public enum WdViewType { wdNormalView = 1, wdOutlineView = 2, wdPrintView = 3 }

    public enum WdSeekView { wdSeekMainDocument = 0, wdSeekCurrentPageHeader = 9, wdSeekCurrentPageFooter = 10 }

    public enum WdDefaultTableBehavior { wdWord8TableBehavior = 0, wdWord9TableBehavior = 1 }

    public enum WdAutoFitBehavior { wdAutoFitFixed = 0, wdAutoFitContent = 1, wdAutoFitWindow = 2 }

    public enum WdParagraphAlignment { wdAlignParagraphLeft = 0, wdAlignParagraphCenter = 1, wdAlignParagraphRight = 2, wdAlignParagraphJustify = 3 }

    public enum WdBaselineAlignment { wdBaselineAlignTop = 0, wdBaselineAlignCenter = 1, wdBaselineAlignBaseline = 2, wdBaselineAlignAuto = 4 }

    /// <summary>Word colours are 0x00BBGGRR values; the callers cast them from ColorTranslator.ToWin32.</summary>
    public enum WdColor { wdColorAutomatic = -16777216, wdColorBlack = 0, wdColorWhite = 16777215 }
}
