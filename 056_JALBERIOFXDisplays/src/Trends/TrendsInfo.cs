/*
 * Holds two limits for a trends display, a maximum number of trends and a maximum text length,
 * plus string constants for a node and its attribute names.
 */
using System;
using System.Runtime;
using System.Runtime.CompilerServices;

using d = JALBERIO.FX.Displays;
using JALBERIO.Common.Displays.Trends;
using p = JALBERIO.FX.Profiles.Displays;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Displays.Trends {
  [Serializable]
	public class TrendsInfo : ITrendsInfo {

		/// <summary>
		/// Node and attribute names that go with the two limits.
		/// </summary>
		public const string TRENDSINFO_NODE="TrendsInfo";
		public const string A_TRENDSINFO_MAXTRENDS="MaxTrends";
		public const string A_TRENDSINFO_MAXLENGTH="MaxTextLength";

		public const string APD_TRENDS="Trends";
		public const string APD_TREND="Trend";
		public const string APD_TREND_TEXT_ID="TextId";
		public const string APD_TREND_RELATEDTREND="AppItemKey";

		private int _maxTrends;
		private int _maxTextLength;


		public TrendsInfo(int maxTrends,int maxTextLength) {
			_maxTrends=maxTrends;
			_maxTextLength=maxTextLength;
		}

    public int MaxTrends {	get { return _maxTrends; } set { _maxTrends=value; } }
		/// <summary>
		/// Can only be set through the constructor, while MaxTrends can be changed later.
		/// </summary>
		public int MaxTextLength {	get { return _maxTextLength; } }

	}
}
