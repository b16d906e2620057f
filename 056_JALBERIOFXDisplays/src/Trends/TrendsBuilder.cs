using System;
using JALBERIO.Common.Displays.Trends;
using JALBERIO.Common.Trends;

namespace JALBERIO.FX.Displays.Trends
{
    /// <summary>
    /// Gives the display application one trend for each trend of its control application that it
    /// does not show yet, named after the trend in display characters.
    /// </summary>
    internal class TrendsBuilder
    {
        private DisplayApplication _application;

        internal TrendsBuilder(DisplayApplication application)
        {
            _application = application;
        }

        internal void BuildTrends()
        {
            if (_application.ControlApplication == null || _application.ControlApplication.Trends == null)
            {
                return;
            }
            foreach (ITrend trend in _application.ControlApplication.Trends)
            {
                if (_application.ApplicationTrends.Find(delegate(IApplicationTrend t) { return t.RelatedTrend.Key == trend.Key; }) == null)
                {
                    string name = trend.DisplayName ?? trend.Key;
                    name = (_application.Display.CharactersInfo as CharactersInfo).GetFlat(name, _application.Display.TrendsInfo.MaxTextLength);
                    _application.ApplicationTrends.Add(new ApplicationTrend(name, trend, _application));
                }
            }
        }
    }
}
