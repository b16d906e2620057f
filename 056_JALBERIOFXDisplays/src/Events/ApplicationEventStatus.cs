/*
 * Wraps one logic event state as a display event status, pairing the state's numeric value with a
 * text held in the application's language set. Once the text is registered, _textUTId points at a
 * master-language entry, and both Text and GetOffset read through that entry. A status created by
 * Clone has no application or master language until SetApplication or SetupApplication supplies
 * them. The ICompile offset for the string table is kept locally only while no text index is
 * assigned.
 */
using System;

using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Languages;

using JALBERIO.Common.Events;

using JALBERIO.FX.Displays.Languages;

namespace JALBERIO.FX.Displays.Events
{
  [Serializable]
  class ApplicationEventStatus : IApplicationEventStatus, ICompile
  {
    #region Attributes

    // text and index
    string _text;
    int    _textUTId;

    // logic event state
    ILogicEventState  _relatedState;

    IApplicationLanguage _masterLanguage;

    DisplayApplication   _application;

    /// <summary>
    /// Strings-table offset returned by GetOffset while _textUTId is not positive; every
    /// constructor starts it at "FFFF".
    /// </summary>
    string _textOffset;

    #endregion

    #region ctor

    /// <summary>
    /// Copies the text, text index and related state but not the application or master language, so
    /// SetApplication must run before Text or GetOffset is used.
    /// </summary>
    private ApplicationEventStatus(ApplicationEventStatus   original)
    {
      _text        = original._text;
      _textUTId    = original._textUTId;
      _relatedState= original._relatedState;
      _textOffset  = "FFFF";
    }
    internal ApplicationEventStatus(ILogicEventState    state, 
                                    DisplayApplication  app)
    {
      // _application must be assigned before the Text setter runs, because the setter registers
      // the text through _application.Languages.
      _relatedState= state;
      _application = app;
      _masterLanguage = app.Languages.GetMasterLanguage();
      // A null DisplayName becomes the empty string before conversion through the display's
      // character info.
      string text  = (app.Display.CharactersInfo as CharactersInfo).GetDisplayText(app.Display, state.DisplayName == null ? "" : state.DisplayName);
      Text         = text;
      _textOffset  = "FFFF";

    }

    internal ApplicationEventStatus(ILogicEventState state,
                                    string           stateName,
                                    DisplayApplication app)
    {
      _relatedState= state;
      _application = app;
      _masterLanguage = app.Languages.GetMasterLanguage();
      // The caller's name is registered as given, without the character conversion used by the
      // other constructor.
      Text         = stateName;
      _textOffset  = "FFFF";
    }

    public override string ToString()
    {
      return _relatedState.Value.ToString() + ", " + _text;
    }

    #endregion

    #region IEventStatus Members

    public int MaxLength
    {
      get { return _application.Display.EventsInfo.MaxTextLength; }
    }

    /// <summary>
    /// Each status always reports exactly one occurrence.
    /// </summary>
    public int Occurencies
    {
      get { return 1; }
    }

    public string Text
    {
      get 
      {
        string text = _text;
        // A positive index makes the master language the source of truth and refreshes the cached
        // copy.
        if (_textUTId > 0)
        {
          text  = _masterLanguage[_textUTId].Text;
          _text = text;
        }
        return text;
      }
      set
      {
        // Equal text skips re-registration, so setting the same value twice costs no language-set
        // work.
        if (value != _text)
        {
          _text = value;
          (_application.Languages as ApplicationLanguageSet).RemoveTextByIndex(_textUTId, value);
          _textUTId = (_application.Languages as ApplicationLanguageSet).AddTextAndGetIndex(value, _application);
        }
      }
    }

    public int Id
    {
      get { return  _relatedState.Value; }
    }

    internal void SetupApplication(DisplayApplication app)
    {
      _application = app;
      _masterLanguage = app.Languages.GetMasterLanguage() as ApplicationLanguage;
    }

    internal int TextUTId
    {
      get { return _textUTId; }
      set { _textUTId = value; }
    }

    #endregion

    #region IComparable Members

    /// <summary>
    /// Compares the "Value, text" strings, so values sort as text: "10, A" comes before "9, B"
    /// because '1' sorts before '9'. A non-status argument makes the cast throw.
    /// </summary>
    public int CompareTo(object obj)
    {
      ApplicationEventStatus st = (ApplicationEventStatus)obj;
      return this.ToString().CompareTo(st.ToString());
    }

    #endregion

    #region Implementation of ICompile interface

    /// <summary>
    /// The type argument is ignored. With a text index, the offset comes from the master-language
    /// record's Strings entry.
    /// </summary>
    public string GetOffset(eDBTableType type)
    {
      if (_textUTId > 0)
      {
        IUserText rec = _masterLanguage[_textUTId];
        ICompile strRec = rec as ICompile;
        return strRec.GetOffset(eDBTableType.Strings);
      }
      return _textOffset;
    }

    public void SetOffset(eDBTableType type, string offset)
    {
      // Only Strings offsets are stored; other table types are dropped.
      if (type == eDBTableType.Strings)
        _textOffset = offset;
    }

    public void SetApplication(IDisplayApplication app)
    {
      _application     = app as DisplayApplication;
      _masterLanguage  = _application.Languages.GetMasterLanguage() as ApplicationLanguage;
    }

    #endregion

    #region ICloneable Members

    public object Clone()
    {
      return new ApplicationEventStatus(this);
    }

    #endregion
  }
}
