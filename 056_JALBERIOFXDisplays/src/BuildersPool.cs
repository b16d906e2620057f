using System;

using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Collections;
using JALBERIO.Common;

using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Buttons;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Accounts;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Languages;

namespace JALBERIO.FX.Displays
{
    /// <summary>
    /// Holds one instance of each builder for a display application, created once in the
    /// constructor and handed out by interface type through GetBuilder, so every caller shares the
    /// same builder objects.
    /// </summary>
    [Serializable]
    public class BuildersPool : IBuildersPool
    {
        /// <summary>
        /// The application display
        /// </summary>
        private IDisplayApplication _displayApp;
        /// <summary>
        /// The folder utilities
        /// </summary>
        private IFolderBuilder _folderBuilder;
        /// <summary>
        /// The account utilities
        /// </summary>
        private IAccountsBuilder _accountsBuilder;
        /// <summary>
        /// The application button builder
        /// </summary>
        private IApplicationButtonBuilder _appButtonBuilder;
        /// <summary>
        /// The application led builder
        /// </summary>
        private IApplicationLedBuilder _appLedBuilder;
        /// <summary>
        /// The enable condition builder
        /// </summary>
        private IEnableConditionBuilder _enConditionBuilder;
        /// <summary>
        /// The points builder
        /// </summary>
        private IPointsBuilder _pointsBuilder;
        /// <summary>
        /// The template builder
        /// </summary>
        private ITemplateBuilder _templateBuilder;
        /// <summary>
        /// The languages report builder
        /// </summary>
        private IApplicationLanguagesReportBuilder _languagesReportBuilder;
        /// <summary>
        /// The application database service
        /// </summary>
        private DBConnections _db;

        /// <summary>
        /// Initializes a new instance of the <see cref="BuildersPool"/> class.
        /// </summary>
        /// <param name="displayApp">The display application.</param>
        internal BuildersPool(IDisplayApplication displayApp)
        {
            // The display application must be non-null here, since the led and button builders
            // read its Display property straight away.
            _displayApp = displayApp;

            // folder utilities
            _folderBuilder = new FolderBuilder(displayApp);

            // account utilities
            _accountsBuilder = new AccountsBuilder(displayApp);

            // led builder
            _appLedBuilder = new ApplicationLedBuilder(displayApp.Display);

            // button builder
            _appButtonBuilder = new ApplicationButtonBuilder(displayApp.Display);

            // enable condition builder
            _enConditionBuilder = new EnableConditionBuilder(displayApp);

            // points builder
            _pointsBuilder = new PointsBuilder(displayApp);

            // template utilities
            _templateBuilder = new TemplateManager(displayApp as DisplayApplication, null);

            // languages report builder
            _languagesReportBuilder = new ExcelLanguagesReport();

            // db connections service
            _db = DBConnections.GetInstance();
        }

        /// <summary>
        /// Gets the builder.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public T GetBuilder<T>() where T : IBuilder
        {
            // folder builder
            if (typeof(T).Name == typeof(IFolderBuilder).Name)
                return (T)_folderBuilder;

            // template builder
            if (typeof(T).Name == typeof(ITemplateBuilder).Name)
                return (T)_templateBuilder;

            // accounts builder
            if (typeof(T).Name == typeof(IAccountsBuilder).Name)
                return (T)_accountsBuilder;

            // application button builder
            if (typeof(T).Name == typeof(IApplicationButtonBuilder).Name)
                return (T)_appButtonBuilder;

            // led builder
            if (typeof(T).Name == typeof(IApplicationLedBuilder).Name)
                return (T)_appLedBuilder;

            // enable conditon builder
            if (typeof(T).Name == typeof(IEnableConditionBuilder).Name)
                return (T)_enConditionBuilder;

            // points builder
            if (typeof(T).Name == typeof(IPointsBuilder).Name)
                return (T)_pointsBuilder;

            // application languages report
            if (typeof(T).Name == typeof(IApplicationLanguagesReportBuilder).Name)
                return (T)_languagesReportBuilder;

            // not supported
            throw new DisplayException("Type " + typeof(T).Name + " is not supported");
        }

        /// <summary>
        /// Gets the db.
        /// </summary>
        /// <value>
        /// The db.
        /// </value>
        public DBConnections DbConnections
        {
            // Returns the shared connection instance captured when the pool was built.
            get { return _db; }
        }
    }
}
