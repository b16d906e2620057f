/*
 * Compiles a display application into one stream of hex characters. The constructor gives every
 * table compiler the same DisplayApplicationDB. InnerCompile runs the setup compiler, then the
 * fixed-area compilers, and each stores its table in that container. AssembleAreas reads the
 * tables back and builds a header of table offsets, followed by application strings, application
 * table, fixed tables and finally the variable table. It then puts a byte length and a 16-bit sum
 * in front. Offsets and lengths are byte counts, got by halving hex string lengths, and the
 * loggers reuse AssembleAreas and each compiler's own log.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.FX.Compilers.Displays.FixedAreas;
using JALBERIO.FX.Compilers.Displays.VariableAreas;
using JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable;
using System.IO;

namespace JALBERIO.FX.Compilers.Displays
{
	public class DisplaysCompiler : IDisplaysCompiler, ILogSource
	{
		#region Constants
		private const int HDR_OFFSET = 34; // Start header 34 bytes before. for this reason offsets are incremental from 34
		#endregion

		#region Class members

		/// <summary>
		/// Overwritten by every compile; both log methods give real content only when the last
		/// compile had it set.
		/// </summary>
		private bool _enableLogger;

		private TextAreaCompiler _textAreaCompiler;
		private BlinkTableCompiler _blinkTableCompiler;
		private SetupTableCompiler _setupTableCompiler;
		private InvalidTableCompiler _invalidTablesCompiler;
		private ContextTableCompiler _contextTableCompiler;
		private AlarmTableCompiler _alarmTableCompiler;
		private DecodeLogicTableCompiler _decodeLogicTableCompiler;

		/// <summary>
		/// Rebuilt on every AssembleAreas call and kept for the logs: version, GUUID, one offset
		/// per table, the application table offset, with the sum and length later inserted in
		/// front.
		/// </summary>
		private StringBuilder _headerExport;

		/// <summary>
		/// Shared by all table compilers built in the constructor, so a table one of them stores is
		/// what AssembleAreas reads.
		/// </summary>
		private DisplayApplicationDB _container = null;

		private ICompilingDictionary _referenceDictionary;

		private ApplicationTableCompiler _applicationTableCompiler;
		
		/// <summary>
		/// When null or empty at the first assembly, it is replaced by eight zero characters, and
		/// that value is kept for later runs.
		/// </summary>
		private string _guuid;

		private IDisplayApplication _appl;

		private JALBERIO.Common.Displays.Compilers.ICompilableCharactersInfo _charInfos;

		/// <summary>
		/// Both are reset by InnerCompile; m_VariableArea receives the variable table text in
		/// _assembleVariableAreas and must match the stream's tail for CompileSplittedAreas.
		/// </summary>
		private StringBuilder m_FixedArea, m_VariableArea;

		#endregion

		#region Constructor

		/// <summary>
		/// The characters info cast gives null if the display's info does not implement
		/// ICompilableCharactersInfo, and AssembleAreas would then fail on its first conversion.
		/// </summary>
		public DisplaysCompiler(IDisplayApplication displayApplication, ICompilingDictionary compilingDictionary, string GUUID)
		{
			this._enableLogger = false;
			_guuid = GUUID;
			_appl = displayApplication;
			_charInfos = _appl.Display.CharactersInfo as JALBERIO.Common.Displays.Compilers.ICompilableCharactersInfo;
			_container = new DisplayApplicationDB();
			_textAreaCompiler = new TextAreaCompiler(displayApplication, _container);
			_blinkTableCompiler = new BlinkTableCompiler(displayApplication, _container);
			_setupTableCompiler = new SetupTableCompiler(displayApplication, _container);
			_invalidTablesCompiler = new InvalidTableCompiler(displayApplication, _container);
			_contextTableCompiler = new ContextTableCompiler(displayApplication, _container);
			_alarmTableCompiler = new AlarmTableCompiler(displayApplication, _container);
			_decodeLogicTableCompiler = new DecodeLogicTableCompiler(displayApplication, _container);
			_applicationTableCompiler = new ApplicationTableCompiler(displayApplication, compilingDictionary, _container);

			this._referenceDictionary = compilingDictionary;
		}

		#endregion

        /// <summary>
        /// Encoding.ASCII turns any non-ASCII character of the log into '?'.
        /// </summary>
        public System.IO.Stream GetLoggingInfo(JALBERIO.Common.Application.Compiler.eLogFormat format)
        {
            StringBuilder sb = this.GetLog(format);
            string sTemp = sb.ToString();
            Stream result = new System.IO.MemoryStream(System.Text.Encoding.ASCII.GetBytes(sTemp));
            return result;
        }

		/// <summary>
		/// Only the application is swapped; tables already in the container stay readable until a
		/// new compile replaces them.
		/// </summary>
		public void SetupApplication(IDisplayApplication app)
		{
			_appl = app;
			_charInfos = _appl.Display.CharactersInfo as JALBERIO.Common.Displays.Compilers.ICompilableCharactersInfo;
			_textAreaCompiler.SetApplication(_appl);
			_blinkTableCompiler.SetApplication(_appl);
			_setupTableCompiler.SetApplication(_appl);
			_invalidTablesCompiler.SetApplication(_appl);
			_contextTableCompiler.SetApplication(_appl);
			_alarmTableCompiler.SetApplication(_appl);
			_decodeLogicTableCompiler.SetApplication(_appl);
			_applicationTableCompiler.SetApplication(_appl);
		}

		/// <summary>
		/// Removing m_VariableArea's length from the end leaves the header and fixed part, because
		/// the variable table is appended last. Remove edits completeExport in place, so
		/// variablePart is the same builder. Example: a 200-character stream with a 40-character
		/// variable table gives 160 characters first and the 40-character table second. With no
		/// variable table, the second element is empty.
		/// </summary>
		public string[] CompileSplittedAreas(bool enableLogger)
		{
			StringBuilder completeExport = InnerCompile(enableLogger);
			int iZ1 = completeExport.Length;
			int iZ2 = m_VariableArea.Length;
			StringBuilder variablePart = completeExport.Remove(iZ1 - iZ2, iZ2);
			return new string[] { variablePart.ToString(), m_VariableArea.ToString() };
		}

		public virtual string Compile(bool enableLogger)
		{
			StringBuilder completeExport = InnerCompile(enableLogger);
			return completeExport.ToString();
		}

		/// <summary>
		/// Any format other than Txt produces the XML log.
		/// </summary>
		public StringBuilder GetLog(JALBERIO.Common.Application.Compiler.eLogFormat type)
		{
			if (type == eLogFormat.Txt)
				return _getTextualLog();
			else
				return _getXMLLog();
		}

		#region Internal Methods

		/// <summary>
		/// The alarm table compiler runs before the application table compiler because the alarm
		/// data point area copies each event's AlarmTable offset, which AlarmTableCompiler sets.
		/// </summary>
		internal void CompileFixedAreas(bool enableLogger)
		{
			_textAreaCompiler.Compile(enableLogger);
			_blinkTableCompiler.Compile(enableLogger);
			_invalidTablesCompiler.Compile(enableLogger);
			_contextTableCompiler.Compile(enableLogger);
			_alarmTableCompiler.Compile(enableLogger);
			_decodeLogicTableCompiler.Compile(enableLogger);
			_applicationTableCompiler.Compile(enableLogger);
		}

		internal void CompileVariableAreas(bool enableLogger)
		{
			_setupTableCompiler.Compile(enableLogger);
		}

		/// <summary>
		/// Needs a prior compile to fill the container. Each call rebuilds _headerExport and the
		/// whole output, and the loggers call it again.
		/// </summary>
		internal StringBuilder AssembleAreas()
		{
			#region Assemble areas inside complete stream
			StringBuilder sbTables = new StringBuilder();
			StringBuilder sbFinal = new StringBuilder();

			// added an export for only the Header
			_headerExport = new StringBuilder();
			_headerExport.Append(((ICompilableDisplay)_appl.Display).DBVersion);

			// time to lay down the GUUID
			if (string.IsNullOrEmpty(_guuid))
			{
				// The default is stored back into _guuid, so later assemblies reuse it.
				_guuid = "00000000";
			}
			//8 chars only
			_headerExport.Append(_charInfos.StringToHex(_guuid, TextCodeEnum.Ascii, false));

			#region Assemble the fixed portion
			// ok, now let's calculate the distance where the display body will start.
			StringBuilder sbApplicationTable = _container.GetTable(eDBTableType.ApplicationTable);
			StringBuilder sbApplicationStrings = _container.GetTable(eDBTableType.ApplicationStrings);
			// (string.Length / 2) to make an integer from an hex string!
			int iAppStrsLen = sbApplicationStrings.ToString().Length;
			// Application strings start at HDR_OFFSET, so the application table begins right after
			// them. Example: 20 hex characters of strings are 10 bytes, giving 34 + 10 = 44. That
			// value becomes the header's last field.
			int iApplTbLength = HDR_OFFSET + (iAppStrsLen >> 1);
			string hexAppTable = _charInfos.ToHex(iApplTbLength, 4);

			int iAppTableBodyLen = sbApplicationTable.ToString().Length;
			// Fixed tables follow header, strings and application table. Example: 10 bytes of
			// strings and 30 bytes of application table put them at 34 + 10 + 30 = 74.
			long lIncrementalOffset = HDR_OFFSET + (iAppStrsLen >> 1) + (iAppTableBodyLen >> 1);

			// The returned offset is where the variable table will begin.
			lIncrementalOffset = this._assembleFixedAreas(lIncrementalOffset, ref sbTables, ref _headerExport);
			#endregion


			// The variable table is placed after every fixed table, so it ends the stream, which
			// both the checksum skip and CompileSplittedAreas rely on.
			this._assembleVariableAreas(lIncrementalOffset, ref sbTables, ref _headerExport);

			// Add reference to application tables.
			_headerExport.Append(hexAppTable);

			// composing output of HEADER + APPLICATION TABLES + APPLICATION TABLE + FIXED TABLES
			sbFinal.Append(_headerExport.ToString()); // HEADER
			sbFinal.Append(sbApplicationStrings.ToString()); // APPLICATION TABLES
			sbFinal.Append(sbApplicationTable.ToString()); // APPLICATION TABLE
			sbFinal.Append(sbTables.ToString()); // FIXED TABLES

			#endregion

			// The value is the stream's byte count plus 2, counting the 2-byte field it is
			// inserted as. A 100-byte stream gets 102.
			long lChecksum = (sbFinal.ToString().Length >> 1) + 2;
			sbFinal.Insert(0, _charInfos.ToHex(lChecksum, 4));
			// tack the same length to our header reference as well.
			_headerExport.Insert(0, _charInfos.ToHex(lChecksum, 4));

			#region Calculate checksum and insert it in the stream
			long iTempCRC = 0;

			// the variable table at the end is not checked.
			StringBuilder sbVariable = this._container.GetTable(eDBTableType.VariableTablesStream);
			string insideStream = sbFinal.ToString();
			// Only characters before the variable table are summed. The length field inserted just
			// above is included in the sum.
			int strLength = insideStream.Length - sbVariable.ToString().Length;

			// Each pair of hex characters is one byte added to a running sum kept to 16 bits, so
			// 0xFFFF plus 0x02 gives 0x0001. A pair that is not hex makes Int32.Parse throw
			// FormatException.
			for (int i = 0; i < strLength; i += 2)
			{
				string sData = insideStream.Substring(i, 2);
				int iData = Int32.Parse(sData, System.Globalization.NumberStyles.HexNumber);
				iTempCRC = iTempCRC + iData;
				// limit longer by an large AND statement.
				iTempCRC = iTempCRC & 0xffff;

			}

			string crcHex = _charInfos.ToHex(iTempCRC, 4);
			// The sum goes in front of the length field, so the stream starts with the sum and
			// then the length, and the sum does not cover itself.
			sbFinal.Insert(0, crcHex);
			// when header is for EXE recompiling, it needs checksum as well.
			_headerExport.Insert(0, crcHex);
			#endregion
			return sbFinal;
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// The setup table is compiled before the fixed areas. Fixed-area code such as the account
		/// area reads offsets stored under VariableTablesStream.
		/// </summary>
		private StringBuilder InnerCompile(bool enableLogger)
		{
			m_FixedArea = new StringBuilder();
			m_VariableArea = new StringBuilder();
			this._enableLogger = enableLogger;
			this.CompileVariableAreas(enableLogger);
			this.CompileFixedAreas(enableLogger);
			StringBuilder completeExport = this.AssembleAreas();
			return completeExport;
		}

		/// <summary>
		/// Appends the eight fixed tables in the order below and writes each one's start to the
		/// header as a four-digit offset. An empty table adds nothing to the stream and FFFF to the
		/// header. Each appended table advances the offset by its byte length: 74 plus a
		/// 12-character table is 80. Reordering the blocks changes both the header field order and
		/// the table positions.
		/// </summary>
		private long _assembleFixedAreas(long lIncrementalOffset, ref StringBuilder pExpJoinTables, ref StringBuilder sHeader)
		{
			string pTable = null;
			string sTableOffset = null;
			#region Application Logic Table

			pTable = _container.GetTable(eDBTableType.ApplicationLogicTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				// pTable.Length is wrong because string length is double of bytes
				lIncrementalOffset += pTable.Length >> 1;

			}

			sHeader.Append(sTableOffset);

			#endregion


			#region Context Table

			pTable = _container.GetTable(eDBTableType.ContextTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion

			#region Alarms Table

			pTable = _container.GetTable(eDBTableType.AlarmTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;

			}

			sHeader.Append(sTableOffset);

			#endregion

			#region TEXT Table

			pTable = _container.GetTable(eDBTableType.TextTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion		

			#region Decode Logic Table

			pTable = _container.GetTable(eDBTableType.DecodeLogicTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion

			#region Invalid Table

			pTable = _container.GetTable(eDBTableType.InvalidTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion

			#region BLINK Table

			pTable = _container.GetTable(eDBTableType.BlinkTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion

			#region MISC. Table

			pTable = _container.GetTable(eDBTableType.MiscTable).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion

			return lIncrementalOffset;

		}

		/// <summary>
		/// Same scheme for the single variable table, whose text is also copied into
		/// m_VariableArea. The advanced offset is not returned.
		/// </summary>
		private void _assembleVariableAreas(long lIncrementalOffset, ref StringBuilder pExpJoinTables, ref StringBuilder sHeader)
		{
			string pTable = null;
			string sTableOffset = null;

			#region Setup Variable Table

			pTable = _container.GetTable(eDBTableType.VariableTablesStream).ToString();
			sTableOffset = "FFFF";
			if (pTable.Length > 0 && !pTable.Equals(""))
			{
				sTableOffset = _charInfos.ToHex(lIncrementalOffset, 4);
				pExpJoinTables.Append(pTable);
				m_VariableArea.Append(pTable);
				lIncrementalOffset += pTable.Length >> 1;
			}

			sHeader.Append(sTableOffset);

			#endregion
		}

		/// <summary>
		/// Gathers each compiler's text log and then the complete stream from a fresh AssembleAreas
		/// call. The header line is printed before that reassembly. When logging was off at the
		/// last compile, only a notice is returned.
		/// </summary>
		private StringBuilder _getTextualLog()
		{
			StringBuilder pRet = null;
			if (_enableLogger)
			{
				pRet = new StringBuilder();
				pRet.AppendLine("---=== Display Area Logger ===---");

				if (_headerExport != null)
				{
					pRet.AppendLine();
					pRet.AppendLine("Header (" + HDR_OFFSET + ") = " + _headerExport.ToString());
				}
				if (_textAreaCompiler != null)
				{
					pRet.AppendLine(_textAreaCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_applicationTableCompiler != null)
				{
					pRet.AppendLine(_applicationTableCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_decodeLogicTableCompiler != null)
				{
					pRet.AppendLine(_decodeLogicTableCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_blinkTableCompiler != null)
				{
					pRet.AppendLine(_blinkTableCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_alarmTableCompiler != null)
				{
					pRet.AppendLine(_alarmTableCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_invalidTablesCompiler != null)
				{
					pRet.AppendLine(_invalidTablesCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_contextTableCompiler != null)
				{
					pRet.AppendLine(_contextTableCompiler.GetLog(eLogFormat.Txt).ToString());
				}
				if (_setupTableCompiler != null)
					pRet.AppendLine(_setupTableCompiler.GetLog(eLogFormat.Txt).ToString());

				pRet.AppendLine("COMPLETE STREAM =");
				pRet.Append(this.AssembleAreas());
			}
			else
			{
				pRet = new StringBuilder("Logger Not Enabled. Set Logger Enabled = true inside compile constructor");
			}

			return pRet;
		}

		/// <summary>
		/// Same content as the text log, wrapped in DISPLAYSLOG elements. The application table log
		/// is placed after the context table here rather than after the text area.
		/// </summary>
		private StringBuilder _getXMLLog()
		{
			StringBuilder pRet = new StringBuilder();
			if (_enableLogger)
			{
				pRet.AppendLine("<DISPLAYSLOG>");

				if (_headerExport != null)
				{
					pRet.AppendLine("<HEADER>" + _headerExport.ToString() + "</HEADER>");
				}
				pRet.AppendLine("<TABLES>");
				if (_textAreaCompiler != null)
				{
					pRet.AppendLine(_textAreaCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_decodeLogicTableCompiler != null)
				{
					pRet.AppendLine(_decodeLogicTableCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_blinkTableCompiler != null)
				{
					pRet.AppendLine(_blinkTableCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_alarmTableCompiler != null)
				{
					pRet.AppendLine(_alarmTableCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_invalidTablesCompiler != null)
				{
					pRet.AppendLine(_invalidTablesCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_contextTableCompiler != null)
				{
					pRet.AppendLine(_contextTableCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_applicationTableCompiler != null)
				{
					pRet.AppendLine(_applicationTableCompiler.GetLog(eLogFormat.Xml).ToString());
				}
				if (_setupTableCompiler != null)
					pRet.AppendLine(_setupTableCompiler.GetLog(eLogFormat.Xml).ToString());

				pRet.AppendLine("</TABLES>");
				pRet.AppendLine("<COMPLETESTREAM>");
				pRet.AppendLine(this.AssembleAreas().ToString());
				pRet.AppendLine("</COMPLETESTREAM>");
				pRet.AppendLine("</DISPLAYSLOG>");
			}
			else
			{
				pRet.Append("<!-- Logger Not Enabled. Set Logger Enabled = true inside compile constructor -->");
			}

			return pRet;
		}

		#endregion

	}
}
