/*
 * Builds two hex-encoded byte tables for a display application and records where each item lands
 * in them. The text compiler first lays out deduplicated slots from the master language, then
 * writes each compiled language's texts into one stream, one language block after another, and
 * sets per-text and per-language offsets; slots reused by duplicates get their offsets through a
 * shared list. The setup compiler writes selected preference values and account records into a
 * FixedTable, which hands back four-digit hex byte offsets. Each compiler stores its stream in the
 * container under its table type, and its logs read that stored table back, so Compile has to run
 * before GetLog.
 */
using System;
using System.Text;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Utilities.Collections.Generics;
using EDBT = JALBERIO.Common.Displays.Compilers.eDBTableType;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas
{
    internal class TextAreaCompiler : IAreaCompiler
    {
        private const Int32 SYSTEM_TEXT_BASE = Int32.MaxValue - 1000;

        #region Fields

        bool _logEnabled;
        DisplayApplicationDB _container;
        IDisplayApplication _appl;
        /// <summary>
        /// Entries whose combined text matched an earlier slot. _OptimizeLanguages refills it and
        /// _setSharedOffsets reads it for each compiled language, so it always reflects the last
        /// layout.
        /// </summary>
        List<UserTextInfo> _sharedTexts = new List<UserTextInfo>();

        #endregion

        #region Inner Classes

        /// <summary>
        /// One slot candidate: a user text id or a running system text index, the master-language
        /// text, the slot offset within a language block, and the combined text across languages
        /// that Equals compares.
        /// </summary>
        private class UserTextInfo : IComparable
        {
            private Int32 _id;
            private IUserText _text;
            private Int32 _offset;
            private bool _isSystemText;
            private string _compareText;

            public UserTextInfo(Int32 id, IUserText text, bool isSystemText, string compareText)
            {
                _id = id;
                _text = text;
                _isSystemText = isSystemText;
                _compareText = compareText;
            }
            public IUserText UserText
            {
                get
                {
                    return _text;
                }
                set
                {
                    _text = value;
                }
            }

            public bool IsSystemText
            {
                get
                {
                    return _isSystemText;
                }
            }

            public Int32 ID
            {
                get
                {
                    return _id;
                }
                set
                {
                    _id = value;
                }
            }

            public Int32 Offset
            {
                get
                {
                    return _offset;
                }
                set
                {
                    _offset = value;
                }
            }

            public override bool Equals(object obj)
            {
                return _compareText.Equals(((obj as UserTextInfo))._compareText);
            }

            public override Int32 GetHashCode()
            {
                return _text.GetHashCode();
            }

            /// <summary>
            /// Orders entries by slot offset.
            /// </summary>
            public Int32 CompareTo(object obj)
            {
                return _offset.CompareTo((obj as UserTextInfo)._offset);
            }

            public override string ToString()
            {
                return (_text.ToString() + " =>" + _offset);
            }
        }
        #endregion

        #region ctor

        public TextAreaCompiler(IDisplayApplication displayAppl, DisplayApplicationDB container)
        {
            _appl = displayAppl;
            _container = container;
            _logEnabled = false;
        }

		#endregion


		#region IAreaCompiler Members

		/// <summary>
		/// The slot layout is built once, then each language is written in turn; offset counts the
		/// bytes already written, so each language's table offset is the total size of the blocks
		/// before it.
		/// </summary>
		public StringBuilder Compile(bool logEnabled)
		{
			_logEnabled = logEnabled;
			Int32 offset = 0;
			StringBuilder texts = new StringBuilder();
			// The display's characters info must implement ICompilableCharactersInfo, since
			// charsInfo is used without a null check.
			ICompilableCharactersInfo charsInfo = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
			//collect all the texts
			IEnumerable<UserTextInfo> optimizedTexts = _OptimizeLanguages();

			ICompilableDisplayApplication cdAppl = (ICompilableDisplayApplication)_appl;

			ILanguagePreferenceDataPoint pref = cdAppl.GetLanguagePreference();

			//if we have no language preference (1 language case) then only compile the master language
			if (pref == null)
			{
				IApplicationLanguage masterLangTexts = _appl.Languages.GetMasterLanguage();
				offset = (CompileSingleLanguageTexts(offset, texts, charsInfo, optimizedTexts, masterLangTexts));
				_setSharedOffsets(charsInfo, masterLangTexts);
			}
			else //multiple languages, get the language preference point and compile all languages from there
			{
				// Languages are compiled in the order of the preference statuses; a status with an
				// empty language id is skipped, and a language no status names gets no block.
				foreach (ILanguagePreferenceStatus status in pref.RenamedStatuses)
				{
					string langId = status.AssociatedLanguage;
					if (!string.IsNullOrEmpty(langId))
					{
						IApplicationLanguage l = _appl.Languages[langId];
						offset = CompileSingleLanguageTexts(offset, texts, charsInfo, optimizedTexts, l);
						_setSharedOffsets(charsInfo, l);
					}
				}
			}

			// The table is handed to the container before the padding below is appended to the
			// returned builder.
			_container.SetTable(EDBT.TextTable, texts);

			// The builder holds two hex digits per byte, so this is the byte count; an odd count
			// gets one zero byte, e.g. 14 digits is 7 bytes, so "00" makes it 8.
			Int32 alignment = texts.Length / 2;
			if ((alignment % 2) == 1)
			{
				texts.Append("00");
			}

			return texts;
		}

		/// <summary>
		/// Writes one language block. Each text is cut or space-padded to its master slot text's
		/// length, so every language's block has the same layout and one set of slot offsets fits
		/// all of them. With master "Start" (5), a longer translation is cut to its first 5
		/// characters, while "Go" becomes "Go" plus three spaces.
		/// </summary>
		private static Int32 CompileSingleLanguageTexts(Int32 offset, StringBuilder sb, ICompilableCharactersInfo charsInfo, IEnumerable<UserTextInfo> optimizedTexts, IApplicationLanguage langTexts)
		{
			//set app language offset.
			string loffset = charsInfo.ToHex(offset, 4);
			((langTexts as ICompile)).SetOffset(EDBT.TextTable, loffset);

			int langTablesize = 0;
			//compile user texts first
			foreach (UserTextInfo info in optimizedTexts)
			{
				IUserText iLText = _getLanguageText(info, langTexts);

				//get info about text size
				string compText = "";
				Int32 lengthDelta = info.UserText.Text.Length - iLText.Text.Length;
				if (lengthDelta < 0)
				{
					compText = iLText.Text.Substring(0, info.UserText.Text.Length);
				}
				else
				{
					compText = iLText.Text + new string(' ', lengthDelta);
				}

				// Text offsets are relative to the start of the language block, not to the table;
				// the language offset set above supplies the base.
				string toff = charsInfo.ToHex(info.Offset, 4);
				(((iLText as ICompile))).SetOffset(EDBT.TextTable, toff);
				string settxt = charsInfo.StringToHex(compText, TextCodeEnum.Ascii, true);

				sb.Append(settxt);
				langTablesize += settxt.Length;
			}

			// langTablesize counts hex digits, so shifting right by one converts it to bytes
			// before adding it to the running offset.
			offset += langTablesize >> 1;
			return offset;
		}

		/// <summary>
		/// The text of the slot in the given language: a system text or a user text by its ID.
		/// </summary>
		private static IUserText _getLanguageText(UserTextInfo info, IApplicationLanguage langTexts)
		{
			return info.IsSystemText ? langTexts.GetSystemText(info.ID) : langTexts[info.ID];
		}

		/// <summary>
		/// Duplicates are never written themselves; for each language they receive the offset of
		/// the first slot that holds identical text.
		/// </summary>
		private void _setSharedOffsets(ICompilableCharactersInfo charsInfo, IApplicationLanguage langTexts)
		{
			foreach (UserTextInfo info in _sharedTexts)
			{
				IUserText iLText = _getLanguageText(info, langTexts);
				((iLText as ICompile)).SetOffset(EDBT.TextTable, charsInfo.ToHex(info.Offset, 4));
			}
		}

		#endregion

		#region Logging

		/// <summary>
		/// Any format other than Txt yields the XML form.
		/// </summary>
		public StringBuilder GetLog(JALBERIO.Common.Application.Compiler.eLogFormat type)
		{
			if (type == JALBERIO.Common.Application.Compiler.eLogFormat.Txt)
				return _getTextualLog();
			else
				return _getXMLLog();

		}

		/// <summary>
		/// Builds the shared slot layout from the master language. Slots are deduplicated by each
		/// text's concatenation across all languages, so two ids share a slot only if every
		/// language has identical text for both. A duplicate is not added: it takes the first
		/// entry's slot offset.
		/// </summary>
		private IEnumerable<UserTextInfo> _OptimizeLanguages()
		{
			ObservableSet<UserTextInfo> combined = new ObservableSet<UserTextInfo>();
			Dictionary<string, UserTextInfo> slots = new Dictionary<string, UserTextInfo>();
			_sharedTexts.Clear();

			IApplicationLanguage masterLangTexts = _appl.Languages.GetMasterLanguage();

			Int32 offset = 0;
			// Only texts with Occurencies above zero get a slot or an offset; the combined text is
			// taken before the master text is truncated.
			foreach (KeyValuePair<Int32, IUserText> txt in masterLangTexts)
			{
				Int32 txtId = txt.Key;
				string compText = _getCombinedText(txtId);

				if (txt.Value.Occurencies > 0)
				{
					// Truncation rewrites the master text in place to at most the display's
					// MaxStringLength.
					Int32 maxLength = Math.Min(_appl.Display.MaxStringLength, txt.Value.Text.Length);
					string truncatedText = txt.Value.Text;
					if (txt.Value.Text.Length > maxLength)
					{
						truncatedText = txt.Value.Text.Substring(0, maxLength);
					}
					txt.Value.Text = truncatedText;

					UserTextInfo uti = new UserTextInfo(txt.Key, txt.Value, false, compText);
					UserTextInfo first;
					if (!slots.TryGetValue(compText, out first))
					{
						combined.Add(uti);
						uti.Offset = offset;
						slots[compText] = uti;
						// The next slot starts one past the end of this text: "ON" at 0 puts the
						// next slot at 3, and "OFF" there puts the one after at 7.
						offset += (txt.Value.Text.Length + 1);
					}
					else
					{
						uti.Offset = first.Offset;
						_sharedTexts.Add(uti);
					}
				}
			}

			// System texts are numbered from 0 in master-list order, and _getLanguageText later
			// fetches them by that index. They share the slot map with user texts, so a system
			// text matching a user text in every language reuses its slot.
			Int32 id = 0;
			foreach (IApplicationSystemText txt in masterLangTexts.ApplicationSystemTexts)
			{
				Int32 maxLength = Math.Min(_appl.Display.MaxStringLength, txt.Text.Length);
				// maxLength never exceeds the text length, so this Substring stays in range.
				string truncatedText = txt.Text.Substring(0, maxLength);
				txt.Text = truncatedText;

				string compText = _getCombinedSystemText(txt.Capability.Id, txt.Id);

				UserTextInfo uti = new UserTextInfo(id++, txt, true, compText);
				UserTextInfo first;
				if (!slots.TryGetValue(compText, out first))
				{
					combined.Add(uti);
					uti.Offset = offset;
					slots[compText] = uti;
					offset += (txt.Text.Length + 1);
				}
				else
				{
					uti.Offset = first.Offset;
					_sharedTexts.Add(uti);
				}
			}

			return combined;
		}

		/// <summary>
		/// Collects the user defined texts with the same ids from all the languages and concatenates them.
		/// </summary>
		private string _getCombinedText(Int32 id)
		{
			string retVal = "";
			foreach (IApplicationLanguage language in _appl.Languages)
			{
				retVal += language.UserTexts[id].Text;
			}
			return retVal;
		}

		/// <summary>
		/// Collects the system texts with the same ids from all the languages and concatenates them.
		/// </summary>
		private string _getCombinedSystemText(Int32 capId, Int32 textId)
		{
			string retVal = "";
			foreach (IApplicationLanguage language in _appl.Languages)
			{
				IApplicationSystemText systemText = language.GetSystemText(capId, textId);

				retVal += systemText.Text;
			}
			return retVal;
		}

		/// <summary>
		/// The Length attribute is the byte count, half the number of hex digits.
		/// </summary>
		private StringBuilder _getXMLLog()
		{
			StringBuilder retVal;
			if (_logEnabled)
			{
				StringBuilder arr = _container.GetTable(EDBT.TextTable);
				retVal = new StringBuilder();
				// No table is stored until Compile has run, so the element is omitted then.
				if (arr != null)
				{
					retVal.AppendLine("<Table Type='" + EDBT.TextTable + "' Length='" + (arr.Length >> 1) + "'>" + arr.ToString() + "</Table>");
				}
			}
			else
			{
				retVal = new StringBuilder("<!-- Text Table Logger not enabled -->");
			}
			return retVal;
		}

		private StringBuilder _getTextualLog()
		{
			StringBuilder retVal;
			if (_logEnabled)
			{
				retVal = new StringBuilder();
				StringBuilder arr = _container.GetTable(EDBT.TextTable);
				if (arr != null)
				{
					retVal.AppendLine();
					retVal.AppendLine("StringTableArea (" + (arr.Length >> 1) + ") = " + arr.ToString());
				}
			}
			else
			{
				retVal = new StringBuilder("Text Area Logger not enabled");
			}
			return retVal;
		}
		#endregion

		public void SetApplication(IDisplayApplication app)
		{
			_appl = app;
		}
	}
}
namespace JALBERIO.FX.Compilers.Displays
{
	/// <summary>
	/// Accumulates a hex-digit stream. Add returns the byte offset of the added data as four hex
	/// digits, reusing existing bytes when it can.
	/// </summary>
	class FixedTable
	{
		#region Fields
		StringBuilder _stream;
		#endregion

		#region Constructor
		internal FixedTable()
		{
			_stream = new StringBuilder();
		}
		internal FixedTable(string stream) : this()
		{
			_stream.Append(stream);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Counts hex digits, not bytes; Add halves it.
		/// </summary>
		internal int TableOffset
		{
			get { return _stream.Length; }
		}
		internal StringBuilder TableStream
		{
			get { return _stream; }
			set { _stream = value; }
		}
		#endregion

		#region Methods
		internal string Add(string stream)
		{
			return Add(stream, 0, false);
		}
		internal string Add(string stream, long OffsetFromStart, bool DisableSmartMode)
		{
			int retOffset = 0;

			// Smart mode looks for the same hex already in the stream. A match at index 0, like no
			// match (-1), takes the append branch.
			if (DisableSmartMode == false) retOffset = _stream.ToString().IndexOf(stream);
			int retOffset2 = 0;
			// A match at an odd digit index would start mid-byte, so the data is appended instead.
			// With stream "0A0B0C", adding "0B" finds index 2 and returns "0001", while adding
			// "A0" finds index 1, is appended, and returns "0003".
			if (retOffset > 0)
			{
				//this is valid only if the part of the string in found at an even offset.
				if ((retOffset % 2) == 1)
				{
					retOffset2 = TableOffset / 2;
					_stream.Append(stream);
				}
				else
				{
					retOffset2 = retOffset / 2;
				}
			}
			else
			{
				retOffset2 = TableOffset / 2;
				_stream.Append(stream);
			}
			// OffsetFromStart shifts the returned offset by a caller-given base.
			return (OffsetFromStart + retOffset2).ToString("X4");
		}
		#endregion
	}
}
namespace JALBERIO.FX.Compilers.Displays.VariableAreas
{
	internal class SetupTableCompiler : IAreaCompiler
	{
		#region Fields

		IDisplayApplication _appl;

		bool _logEnabled;
		DisplayApplicationDB _container;
		#endregion

		#region ctor

		internal SetupTableCompiler(IDisplayApplication appl, DisplayApplicationDB container)
		{
			_appl = appl;
			_container = container;
			_logEnabled = false;
		}

		#endregion
		#region IAreaCompiler Members

		/// <summary>
		/// Preferences are added before accounts, so account offsets follow the preference bytes;
		/// each part is skipped when its collection is null.
		/// </summary>
		public StringBuilder Compile(bool logEnabled)
		{
			_logEnabled = logEnabled;
			FixedTable setupTable = new FixedTable();
			if (_appl.Folders != null)
			{
				_compilePreferenceDataPoints(ref setupTable);
			}
			if (_appl.Accounts != null)
			{
				_compileAccounts(ref setupTable);
			}
			_container.SetTable(EDBT.VariableTablesStream, setupTable.TableStream);
			return setupTable.TableStream;
		}
		#endregion

		#region Logging

		public StringBuilder GetLog(JALBERIO.Common.Application.Compiler.eLogFormat type)
		{
			if (type == JALBERIO.Common.Application.Compiler.eLogFormat.Txt)
				return _getTextualLog();
			else
				return _getXMLLog();

		}
		#endregion

		#region Preference Data Points

		/// <summary>
		/// Each preference point on every page of every folder gets the value of its first selected
		/// status as one byte. Smart mode is disabled, so every preference owns a separate byte;
		/// with no selected status its offset is "FFFF".
		/// </summary>
		private void _compilePreferenceDataPoints(ref FixedTable setupTable)
		{
			ICompilableCharactersInfo charsInfo = (_appl.Display.CharactersInfo as ICompilableCharactersInfo);
			foreach (JALBERIO.Common.Displays.Folders.IFolder folder in _appl.Folders)
			{
				foreach (JALBERIO.Common.Displays.Pages.IPage page in folder.Pages)
				{
					if (page.Points != null)
					{
						foreach (JALBERIO.Common.Displays.Points.IPoint ip in page.Points)
						{
                            if (ip.Type.Id == PointTypeEnum.Preference)
                            {
                                string val = "";
                                IPreferenceDataPoint pref = (ip.DataPoint as IPreferenceDataPoint);
                                IEnumerable<IEnumStatus> ienum = pref.RenamedStatuses;
                                foreach (IEnumStatus enumStatus in ienum)
                                {
                                    //only one should be selected
                                    if (enumStatus.IsSelected == true)
                                    {
                                        val = charsInfo.ToHex(enumStatus.Value, 2);
                                        break;
                                    }
                                }
								string offset = "FFFF";
								if (val.Length > 0)
								{
									offset = setupTable.Add(val, 0, true);
								}
								((pref as ICompile)).SetOffset(EDBT.VariableTablesStream, offset);
							}
						}
					}
				}
			}
		}
		#endregion

		/// <summary>
		/// Each account record holds the password bytes, four zero bytes, an 8-byte login, a level
		/// byte and a zero byte. A password "ab" with login "op" gives 2+4+8+1+1 = 16 bytes, the
		/// login padded with six spaces. Records go in with smart mode, so an identical earlier
		/// record at an even index is reused.
		/// </summary>
		private void _compileAccounts(ref FixedTable setupTable)
		{
			ICompilableCharactersInfo charsInfo = (_appl.Display.CharactersInfo as ICompilableCharactersInfo);

			foreach (JALBERIO.Common.Displays.Accounts.IAccount account in _appl.Accounts)
			{
				StringBuilder secRecord = new StringBuilder();

				//password: ASCII
				for (int i = 0; i < account.Password.Length; i++)
				{
					char c = account.Password[i];
					secRecord.Append(charsInfo.ToHex((int)c, 2));
				}
				secRecord.Append("00000000");

				//login:    ASCII (8 Bytes)
				string user = account.UserName;
				Int32 NAME_TABLE_SIZE = 8;
				// Names longer than 8 characters are cut to fit the 8-byte field.
				if (user.Length <= NAME_TABLE_SIZE)
				{
					user = account.UserName + new string(' ', NAME_TABLE_SIZE - user.Length);
				}
				else
				{
					user = user.Substring(0, NAME_TABLE_SIZE);
				}
				for (int i = 0; i < user.Length; i++)
				{
					char c = user[i];
					secRecord.Append(charsInfo.ToHex((int)c, 2));
				}

				//level:    u8
				secRecord.Append(charsInfo.ToHex((int)account.Level.Id, 2));
				secRecord.Append("00");

				string offset = setupTable.Add(secRecord.ToString());
				(account as ICompile).SetOffset(EDBT.VariableTablesStream, offset);
			}
		}
		#region Logging

		/// <summary>
		/// Length in parentheses is the byte count of the stored setup table; nothing follows when
		/// Compile has not stored one.
		/// </summary>
		StringBuilder _getTextualLog()
		{
			StringBuilder retVal;
			if (_logEnabled)
			{
				retVal = new StringBuilder();
				StringBuilder arr = _container.GetTable(EDBT.VariableTablesStream);
				if (arr != null)
				{
					retVal.AppendLine();
					retVal.AppendLine("SetupTable (" + (arr.Length >> 1) + ") = " + arr.ToString());
				}
			}
			else
			{
				retVal = new StringBuilder("Setup Table Logger not enabled");
			}
			return retVal;
		}

		StringBuilder _getXMLLog()
		{
			StringBuilder retVal;
			if (_logEnabled)
			{
				retVal = new StringBuilder();
				StringBuilder arr = _container.GetTable(EDBT.VariableTablesStream);
				if (arr != null)
				{
					retVal.AppendLine("<Table Type='" + EDBT.VariableTablesStream + "' Length='" + (arr.Length >> 1) + "'>" + arr.ToString() + "</Table>");
				}
			}
			else
			{
				retVal = new StringBuilder("Setup Table Logger not enabled");
			}
			return retVal;
		}
		#endregion


		/// <summary>
		/// Replaces the application used by later Compile calls; tables already stored in the
		/// container stay as they are.
		/// </summary>
		public void SetApplication(IDisplayApplication app)
		{
			_appl = app;
		}
	}
}
