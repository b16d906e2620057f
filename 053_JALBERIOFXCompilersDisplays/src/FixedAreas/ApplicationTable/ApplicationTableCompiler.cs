/*
 * Compiles a display application into one hex-encoded Application Table by running a set of
 * per-area sub-compilers that write into a single shared ApplicationTable. The constructor creates
 * that table and hands it, with the application and the reference dictionary, to the
 * sub-compilers. Compile runs them in a fixed order, then joins their areas and stores the result
 * in the DisplayApplicationDB container. The order matters because some sub-compilers, such as
 * ButtonCompiler, measure areas already in the table to work out their own offsets. GetLog and
 * SetApplication pass through to the same sub-compilers, and GetLog reports only on the last
 * Compile.
 */
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Application.Compiler;
using System.Text;


namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{    
    /// <summary>
    /// Компилятор Application Table
    /// </summary>


    internal class ApplicationTableCompiler : IAreaCompiler
    {
        #region private fields

        /// <summary>
        /// Ссылка на приложение
        /// </summary>
        private IDisplayApplication _appl;
        
        /// <summary>
        /// Флаг записи лога
        /// </summary>
        private bool _logEnabled;

        /// <summary>
        /// Коллекция заголовочных данных Application Table
        /// </summary>
        private ApplicationTable _table;

        /// <summary>
        /// Словарь ссылок для компиляции
        /// </summary>
        private ICompilingDictionary _refDictionary;

        /// <summary>
        /// Контейнер для результирующих таблиц
        /// </summary>
        private DisplayApplicationDB _container;

        /// <summary>
        /// Компилятор таблицы объектов FolderInfo 
        /// </summary>        
        private FolderCompiler _folderCompiler;

        /// <summary>
        /// Компилятор таблицы условий активаций
        /// </summary>
        private EnableConditionCompiler _enableCondCompiler;

        /// <summary>
        /// Компилятор таблицы объектов TaskDevice 
        /// </summary>
        private DeviceCompiler _deviceCompiler;

        /// <summary>
        /// Компилятор таблицы языков
        /// </summary>
        private LanguageCompiler _langCompiler;

        /// <summary>
        /// Компилятор таблицы объектов TaskDataPoint
        /// </summary>
        private DataPointCompiler _dataPointCompiler;

        /// <summary>
        /// Компилятор таблицы объектов страниц
        /// </summary>
        private PageCompiler _pageCompiler;

        /// <summary>
        /// Компилятор таблицы объектов Account
        /// </summary>
        private AccountCompiler _accountCompiler;

        /// <summary>
        /// Компилятор таблицы LED
        /// </summary>
        private LedCompiler _ledCompiler;

        /// <summary>
        /// Компилятор таблиц кнопок
        /// </summary>
        private ButtonCompiler _buttonCompiler;

        /// <summary>
        /// Компилятор системных строк
        /// </summary>
        private SystemStringCompiler _sysStringsCompiler;

        /// <summary>
        /// Компилятор таблицы объектов TaskInfopoint
        /// </summary>
        private InfoPointCompiler _infopointCompiler;

        /// <summary>
        /// Компилятор таблицы объектов AlarmDataPoint
        /// </summary>
        private AlarmDataPointCompiler _alarmDataPointCompiler;

        /// <summary>
        /// Компилятор областей событий меню
        /// </summary>
        private EventMenuAreaCompiler _eventsMenuAreaCompiler;

        /// <summary>
        /// Компилятор таблицы объектов Resource
        /// </summary>
        private ResourceCompiler _resourceCompiler;

        /// <summary>
        /// Компилятор таблицы Schedule level
        /// </summary>
        private SchedulerCompiler _schedulerCompiler;

        /// <summary>
        /// Компилятор объектов тренда
        /// </summary>
        private TrendsCompiler _trendsCompiler;
        #endregion

        #region constructor

        /// <summary>
        /// Builds one ApplicationTable for the life of this compiler. Every sub-compiler except
        /// SchedulerCompiler gets that same instance, so the areas they write are what
        /// _assembleAreas later reads back from _table.
        /// </summary>
        internal ApplicationTableCompiler( IDisplayApplication appl, ICompilingDictionary refenceDictionary,
                                            DisplayApplicationDB container)
        {
            _appl = appl;
            // Logging stays off until Compile sets it, so calling GetLog before any Compile
            // returns the not-enabled notice.
            _logEnabled = false;

            // Created only here and never reassigned, so areas stay in it from one Compile to the
            // next unless a sub-compiler sets them again.
            _table = new ApplicationTable();

            _refDictionary = refenceDictionary;

            // The container comes from the caller and receives the finished table; this class does
            // not create it.
            _container = container;

            _folderCompiler = new FolderCompiler( _appl, _table);
            _enableCondCompiler = new EnableConditionCompiler( _appl, _refDictionary, _table);
            _deviceCompiler = new DeviceCompiler(_appl, _table);
            _langCompiler = new LanguageCompiler(_appl, _table);
            _dataPointCompiler = new DataPointCompiler(_appl, _refDictionary, _table);
            _pageCompiler = new PageCompiler(_appl, _table);
            _accountCompiler = new AccountCompiler(_appl, _table);
            _ledCompiler = new LedCompiler(_appl, _table);
            _buttonCompiler = new ButtonCompiler(_appl, _table);
            _sysStringsCompiler = new SystemStringCompiler( _appl, _table );
            _infopointCompiler = new InfoPointCompiler(_appl, _refDictionary, _table);
            _schedulerCompiler = new SchedulerCompiler(_appl, _refDictionary);
            _alarmDataPointCompiler = new AlarmDataPointCompiler(_appl, _table, _refDictionary);
            _eventsMenuAreaCompiler = new EventMenuAreaCompiler(_appl, _table);
            _resourceCompiler = new ResourceCompiler(_appl, _table);
            _trendsCompiler = new TrendsCompiler(_appl, _table);
        }

        #endregion

        #region public methods

        /// <summary>
        /// Функция компиляции представления в набор таблиц
        /// </summary>
        /// <param name="logEnabled">Флаг записи лога компиляции</param>
        /// <returns>Возвращает лог для отдельной таблицы (null для внешних таблиц)</returns>
        public StringBuilder Compile( bool logEnabled )
        {
            // Remembered so GetLog knows whether the last compile collected log data.
            _logEnabled = logEnabled;

            // Call order is significant: ButtonCompiler measures the areas already present in
            // _table when it runs, so moving a compiler from one side of it to the other changes
            // the offsets the buttons record.
            _folderCompiler.Compile( logEnabled );

            _enableCondCompiler.Compile( logEnabled );

            _deviceCompiler.Compile( logEnabled );

            _langCompiler.Compile(logEnabled);

            _dataPointCompiler.Compile(logEnabled);
            _infopointCompiler.Compile(logEnabled);
            
            _schedulerCompiler.Compile(logEnabled);

            _pageCompiler.Compile( logEnabled );

            _eventsMenuAreaCompiler.Compile(logEnabled);

            _accountCompiler.Compile( logEnabled );

            _ledCompiler.Compile( logEnabled );

            _alarmDataPointCompiler.Compile(logEnabled);

            // Its return value is ignored; the single and multiple button areas reach the table
            // through SetArea on the shared _table.
            _buttonCompiler.Compile(logEnabled);
            
            _sysStringsCompiler.Compile(logEnabled);

            _trendsCompiler.Compile(logEnabled);

            _resourceCompiler.Compile(logEnabled);

            // Every sub-compiler's return value is discarded, so the table is built only from what
            // they stored in _table.
            StringBuilder res = _assembleAreas();

            // The finished hex stream is stored under ApplicationTable in the shared
            // DisplayApplicationDB, where callers pick it up.
            _container.SetTable( eDBTableType.ApplicationTable, res ); 

            // Returns null because the result goes to _container rather than to the caller.
            return null;
        }

        /// <summary>
        /// Возврат лога компиляции
        /// </summary>
        /// <param name="type">Тип лога</param>
        /// <returns>Возвращает лог</returns>
        public StringBuilder GetLog( eLogFormat type )
        {
            StringBuilder res;

            // If logging was off in the last Compile, only a one-line notice is returned: plain
            // text for Txt, and an XML comment for any other format.
            if (_logEnabled)
            {
                res = new StringBuilder();
                if (_table != null)
                {
                    // Only the XML format gets a wrapping Table element; the text log is the bare
                    // concatenation of the sub-compiler logs.
                    if( type == eLogFormat.Xml )
                        res.AppendLine( "<Table Type='" + eDBTableType.ApplicationTable + "'>" ); 
                    // The page log comes first and is the only one followed by a line break here;
                    // the others are appended as returned. Sections follow their own order, not
                    // the compile order, and the infopoint and scheduler compilers add no section.
                    res.AppendLine(_pageCompiler.GetLog(type).ToString());
                    res.Append(_folderCompiler.GetLog(type).ToString());
                    res.Append(_dataPointCompiler.GetLog(type).ToString());
                    res.Append(_alarmDataPointCompiler.GetLog(type).ToString());
                    res.Append(_accountCompiler.GetLog(type).ToString());
                    res.Append(_ledCompiler.GetLog(type).ToString());
                    res.Append(_buttonCompiler.GetLog(type).ToString());
                    res.Append(_langCompiler.GetLog(type).ToString());
                    res.Append(_enableCondCompiler.GetLog(type).ToString());
                    res.Append(_sysStringsCompiler.GetLog(type).ToString());
                    res.Append(_trendsCompiler.GetLog(type).ToString());
                    res.Append( _deviceCompiler.GetLog( type ).ToString() );
                    res.Append(_resourceCompiler.GetLog(type).ToString());
                    res.Append(_eventsMenuAreaCompiler.GetLog(type).ToString());
                    if (type == eLogFormat.Xml)
                        res.AppendLine( "</Table>" ); 
                }
            }
            else
            {
                if (type == eLogFormat.Txt)
                    res = new StringBuilder("Application Table Logger not enabled");
                else
                    res = new StringBuilder("<!-- Application Table Logger not enabled -->");
            }
            return res;
        }
        #endregion

        /// <summary>
        /// Функция предназначена для сборки бинарного представления таблицы
        /// </summary>
        private StringBuilder _assembleAreas()
        {
            StringBuilder res = new StringBuilder();

            // Each area is a hex string with two characters per byte, so joining them gives the
            // table image. DataPointArea through DevDataEvtArea must stay in exactly the order
            // ButtonCompiler uses to compute its offset, with ButtonArea and then MultiButtonArea
            // directly after them. Otherwise the offsets the button areas were built with no
            // longer match where they end up.
            res.Append(_table.GetArea(eDBTableType.DataPointArea));
            res.Append(_table.GetArea(eDBTableType.DeviceArea));
            res.Append(_table.GetArea(eDBTableType.ResourceArea).ToString());
            res.Append(_table.GetArea(eDBTableType.LanguageArea).ToString());
            res.Append( _table.GetArea( eDBTableType.LedArea ).ToString() );
            res.Append( _table.GetArea( eDBTableType.PageArea ).ToString() );
            res.Append(_table.GetArea(eDBTableType.FolderArea).ToString());
            res.Append(_table.GetArea(eDBTableType.ButtonJumpEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.ButtonNoACKEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.DevDataEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.ButtonArea).ToString());
            res.Append(_table.GetArea(eDBTableType.MultiButtonArea).ToString());
            res.Append(_table.GetArea(eDBTableType.InfopointOverrideEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.MultipleOverrideEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.EnableConditionArea).ToString());
            res.Append(_table.GetArea(eDBTableType.AccountArea).ToString());
            res.Append(_table.GetArea(eDBTableType.InfopointArea).ToString());
            res.Append(_table.GetArea(eDBTableType.AlarmAndTrendCfgArea).ToString());
            res.Append(_table.GetArea(eDBTableType.ScheduleArea).ToString());
            res.Append(_table.GetArea(eDBTableType.NonVolDataEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.SensorConfigEvtArea).ToString());
            res.Append(_table.GetArea(eDBTableType.SystemStringArea).ToString());
            // One more byte, FF, is appended after the last area.
            res.Append("FF");
            return res;
        }

        /// <summary>
        /// Метод заменяет IDisplayApplication модели текущей
        /// </summary>
        /// <param name="app">Ссылка на экземпляр интерфейса</param>
        public void SetApplication( IDisplayApplication app )
        {
            // Switches this compiler and all sixteen sub-compilers to the new application. Nothing
            // is recompiled until Compile is called again.
            _appl = app;
            _folderCompiler.SetApplication( app );
            _enableCondCompiler.SetApplication(app);
            _deviceCompiler.SetApplication( app );
            _langCompiler.SetApplication( app );
            _dataPointCompiler.SetApplication( app );
            _pageCompiler.SetApplication(app);
            _accountCompiler.SetApplication(app);
            _ledCompiler.SetApplication(app);
            _buttonCompiler.SetApplication(app);
            _sysStringsCompiler.SetApplication( app );
            _infopointCompiler.SetApplication(app);
            _schedulerCompiler.SetApplication(app);
            _alarmDataPointCompiler.SetApplication(app);
            _eventsMenuAreaCompiler.SetApplication(app);
            _resourceCompiler.SetApplication(app);
            _trendsCompiler.SetApplication(app);
        }
    }
}
