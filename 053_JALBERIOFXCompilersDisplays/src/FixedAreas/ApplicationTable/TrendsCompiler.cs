using System;
using System.Text;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// Objet de compilation de la table d'index des tendances d'application. La table est compilée dans la méthode Compile , 
    /// qui doit être appelée en premier. Puis ensuite ce peut être logé en utilisant la méthode GetLog. Si les logs ne doivent 
    /// pas être compilés, il suffit de passer un argument FALSE à la méthode Compile.
    /// </summary>
    internal class TrendsCompiler : IAreaCompiler
    {
        private IDisplayApplication _appl = null;
        private ApplicationTable _container = null;
        private bool _logEnabled = false;

        /// <summary>
        /// Constructeur de l'objet
        /// </summary>
        /// <param name="appl">Référence à l'application en cours de compilation.</param>
        /// <param name="table">Référence à la table d'application dans laquelle compiler les données.</param>
        internal TrendsCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            _appl = appl;
            _container = table;
            _logEnabled = false;
        }

        /// <summary>
        /// Méthode utilisée pour changer l'application référencée par cet objet.
        /// </summary>
        /// <param name="app">Application</param>
        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

        /// <summary>
        /// Méthode utilisée pour compiler les données en provenance de l'application. Les résultats sont retournés dans un
        /// StringBuilder, mais peuvent aussi être accessibles en utilisant la méthode GetLog dans le format binaire ou XML.
        /// </summary>
        /// <returns>Contenu compilé, stocké sous la forme d'une StringBuilder.</returns>
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;            
            StringBuilder retval = new StringBuilder();
            StringBuilder items = new StringBuilder();

            ICompilableCharactersInfo info = _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            // The trend menus area is only built when a trends folder exists. The log and
            // activation folders are then counted independently, so nbTrends is 0, 1 or 2.
            IFolder trendsFolder = _appl.Folders.Find(
                f => f.Type.Id == FolderTypeEnum.TRENDS_FOLDER
                );
            if (trendsFolder != null)
            {
                int nbTrends = 0;

                IFolder trendLogFolder = _appl.Folders.Find(
                f => f.Type.Id == FolderTypeEnum.TREND_LOGS_FOLDER
                );
                if (trendLogFolder != null) nbTrends++;

                IFolder trendActivationFolder = _appl.Folders.Find(
                f => f.Type.Id == FolderTypeEnum.TREND_ACTIVATIONS_FOLDER
                );
                if (trendActivationFolder != null) nbTrends++;

                if (nbTrends > 0)
                {
                    // Items prefix: a zero byte and then the menu count.
                    items.Append(info.ToHex(0, 2));
                    // If a folder exists but has no page of the requested type, CompileMenu
                    // returns an empty string, so only the menu entries actually written are counted.
                    string logMenu = CompileMenu(trendLogFolder, PageTypeEnum.TREND_LOGS_MENU);
                    string activationMenu = CompileMenu(trendActivationFolder, PageTypeEnum.TREND_ACTIVATIONS_MENU);
                    int nbMenus = (logMenu.Length > 0 ? 1 : 0) + (activationMenu.Length > 0 ? 1 : 0);
                    items.Append(info.ToHex(nbMenus, 2));
                    items.Append(logMenu);
                    items.Append(activationMenu);
                }
            }

            // On compile quelque chose que si au moins une tendances est définie.
            if (items.Length > 0)
            {
                // Header: type byte 43, a zero byte, and a size field that is 4 hex characters
                // wide.
                retval.Append(info.ToHex(43, 2));
                retval.Append(info.ToHex(0, 2));
                // The size is counted in bytes: the items plus the 4 header bytes. For example,
                // 2 menus give 2 + 2 × 3 = 8 item bytes, so size = 12.
                int size = (items.Length >> 1) + 4; // Les 2 items précédant + le size.
                retval.Append(info.ToHex(size, 4));
                retval.Append(items.ToString());

                _container.SetArea(eDBTableType.TREND_MENUS_AREA, retval);
            }


            return retval;
        }


        /// <summary>
        /// Méthode utilisée pour récupérer la sortie du logger dans un format spécifique.
        /// </summary>
        /// <param name="type">Type de sortie attendu.</param>
        /// <returns>Contenu du logger dans le format voulu.</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            if (type == eLogFormat.Txt)
            {
                return _getTextualLog();
            }
            else
            {
                return _getXMLLog();
            }
        }

        /// <summary>
        /// Méthode utilisée pour compiler un menu du type spécifié.
        /// </summary>
        /// <param name="f">Folder du menu recherché</param>
        /// <param name="pt">Type du menu recherché.</param>
        /// <returns>le menu si trouvé, sinon une chaîne vide.</returns>
        private string CompileMenu(IFolder f, PageTypeEnum pt)
        {
            if (f == null)
            {
                return "";
            }
            IPage page = f.Pages.Find(
            p => p.Type.Id == pt
            );
            if (page == null)
            {
                return "";
            }
            ICompilableCharactersInfo info = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            StringBuilder retval = new StringBuilder();
            // GetOffset is appended unchecked here; unlike SystemStringCompiler, this path has no
            // FFFF fallback for a null offset.
            retval.Append(((ICompile)f).GetOffset(eDBTableType.STANDARD_STRING));
            retval.Append(info.ToHex(((ICompilablePage)(page)).Index, 2));
            return retval.ToString();
        }

        /// <summary>
        /// Retourne les données du logger au format texte.
        /// </summary>
        /// <returns>Données du logger au format texte dans un StringBuilder.</returns>
        private StringBuilder _getTextualLog()
        {
            StringBuilder retval;
            if (_logEnabled)
            {
                retval = new StringBuilder();
                string table = _container.GetArea(eDBTableType.TREND_MENUS_AREA).ToString();
                retval.AppendLine("Trends Area (" + (table.Length >> 1) + ") = " + table);
            }
            else
            {
                retval = new StringBuilder("Trends Area Logger not enabled");
            }

            return retval;
        }

        /// <summary>
        /// Retourne le contenu du logger en format XML.
        /// </summary>
        /// <returns>Contenu du logger en XML dans un StringBuilder.</returns>
        private StringBuilder _getXMLLog()
        {
            StringBuilder retval;
            if (_logEnabled)
            {
                retval = new StringBuilder();
                string table = _container.GetArea(eDBTableType.TREND_MENUS_AREA).ToString();
                retval.AppendLine("<Area Type='" + eDBTableType.TREND_MENUS_AREA + "' Length='" + (table.Length >> 1) + "'>");
                retval.Append(table);
                retval.Append("</Area>");
            }
            else
            {
                retval = new StringBuilder("<!-- Trends Area Logger not enabled -->");
            }


            return retval;
        }
    }
}
