/*
 * Holds the texts of one language in a display application and enumerates them as pairs of an
 * integer id and an IUserText. User texts are reached by id through UserTexts or the indexer.
 * System texts can be listed, or found by index or by capability id and text id. IsMaster and
 * LanguageID are read-only, while Description can be set.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Displays.Languages
{
    public interface IApplicationLanguage : IEnumerable<KeyValuePair<int, IUserText>>, ICloneable
    {
        bool IsMaster
        {
            get;
        }

        string LanguageID
        {
            get;
        }

        string Description
        {
            get;
            set;
        }

        int CountAllTexts
        {
            get;
        }

        IEnumerable<IUserText>           ApplicationUserTexts
        {
            get;
        }

        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationSystemText> ApplicationSystemTexts
        {
            get;
        }

        IApplicationSystemText GetSystemText( int index );

        IApplicationSystemText GetSystemText( int capability, int textId );

        IDictionary<int, IUserText> UserTexts
        {
            get;
        }

        IList<IApplicationSystemText> SystemTexts
        {
            get;
        }

        IUserText this[ int id ]
        {
            get;
            set;
        }
    }
}
