/*
 * The languages of a display application, enumerable and indexed by language string.
 * GetMasterLanguage and SetMasterLanguage read and choose the master. AddLanguage takes a language
 * and a description and returns a string, while RemoveLanguage and ContainsLanguage take a
 * language id.
 */
using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Displays.Languages
{
    public interface IApplicationLanguages : IEnumerable<IApplicationLanguage>, ICloneable
    {
        int Count
        { get; }

        IApplicationLanguage GetMasterLanguage();

        void SetMasterLanguage( string language );

        string AddLanguage( string language, string description );

        void RemoveLanguage( string language );

        bool ContainsLanguage( string langID );

        IApplicationLanguage this[ string language ]
        {
            get;
        }
    }
}
