/*
 * Defines the exception the Word wrapper raises, built either from one of a fixed set of failure
 * kinds or from a free message string.
 */
using System;

using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.WordComponent.Exception
{
    public class WordException : JALBERIO.Common.Exceptions.BaseException
    {
        /// <summary>
        /// Each kind carries its message text in an EnumAttribute.
        /// </summary>
        public enum eWordExceptionType
        {
            [EnumAttribute("Microsoft Word is not installed")]
            WordNotInstalled,
            [EnumAttribute("No current document is defined")]
            NoCurrentDocument,
            [EnumAttribute("Cell width is too small")]
            CellWidthTooSmall,
            [EnumAttribute("Row height is too small")]
            RowHeightTooSmall,
            [EnumAttribute("Unable to save the document")]
            UnableTosaveTheDocument
        };

        /// <summary>
        /// Passes the text EnumStringConverter produces for the chosen kind to the base exception
        /// as its message.
        /// </summary>
        public WordException(eWordExceptionType type)
            : base(EnumStringConverter.EnumToString(type))
        {

        }

        /// <summary>
        /// For failures no listed kind covers; the text goes straight to the base exception.
        /// </summary>
        public WordException(string message)
            : base(message)
        {

        }
    }
}
