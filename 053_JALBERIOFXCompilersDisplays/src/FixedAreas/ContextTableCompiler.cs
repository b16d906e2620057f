using System;
using System.Text;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas
{
    /// <summary>
    /// Objet de compilation de la table de contexte. La table est compilée dans la méthode Compile , qui doit être appelée en premier. 
    /// Puis ensuite ce peut être logé en utilisant la méthode GetLog. Si les logs ne doivent pas être compilés, il suffit de passer un argument FALSE à la méthode Compile.
    /// </summary>
    internal class ContextTableCompiler : IAreaCompiler
    {
        private IDisplayApplication _appl = null;
        private bool _logEnabled = false;
        private DisplayApplicationDB _container = null;

        /// <summary>
        /// Constructeur de l'objet
        /// </summary>
        /// <param name="appl">Référence à l'application en cours de compilation.</param>
        /// <param name="container">Référence à la table de faits.</param>
        internal ContextTableCompiler(IDisplayApplication appl, DisplayApplicationDB container)
        {
            _appl = appl;
            _container = container;
            _logEnabled = false;
        }

        /// <summary>
        /// Méthode utilisée pour compiler les données en provenance de l'application. Les résultats sont retournés dans un
        /// StringBuilder, mais peuvent aussi être accessibles en utilisant la méthode GetLog dans le format binaire ou XML.
        /// </summary>
        /// <returns>Contenu compilé, stocké sous la forme d'une StringBuilder.</returns>
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;

            FixedTable contextTable = new FixedTable();

            ICompilableCharactersInfo info = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            if (_appl.Folders != null)
            {
                foreach (IFolder f in _appl.Folders)
                {
                    // Folders with a null or empty inactive-button list get no entry, and
                    // SetOffset is not called for them, so their CONTEXT_TABLE offset is left as
                    // it was.
                    if (f.InactiveButtons != null && f.InactiveButtons.Count > 0)
                    {
                        // For example, two inactive buttons with codes 5 and 12 give "050C", which
                        // is 4 characters or 2 bytes.
                        string data = "";
                        foreach (IButton b in f.InactiveButtons)
                        {
                            data += info.ToHex((b as IFirmwareItem).FirmwareCode, 2);
                        }

                        // The offset returned by FixedTable.Add is stored on the folder so that
                        // folder records can refer to this entry.
                        string offset = contextTable.Add(data);
                        ((ICompile)f).SetOffset(eDBTableType.CONTEXT_TABLE, offset);
                    }
                }
            }

            _container.SetTable(eDBTableType.CONTEXT_TABLE, contextTable.TableStream);
            return contextTable.TableStream;
        }

        /// <summary>
        /// Méthode utilisée pour récupérer la sortie du logger dans un format spécifique.
        /// </summary>
        /// <param name="type">Type de sortie attendu.</param>
        /// <returns>Contenu du logger dans le format voulu.</returns>
        public StringBuilder GetLog(JALBERIO.Common.Application.Compiler.eLogFormat type)
        {
            if (type == JALBERIO.Common.Application.Compiler.eLogFormat.Txt)
            {
                return _getTextualLog();
            }
            else
            {
                return _getXMLLog();
            }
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
                StringBuilder table = _container.GetTable(eDBTableType.CONTEXT_TABLE);
                if (table != null)
                {
                    retval.AppendLine();
                    retval.AppendLine("ContextTable (" + (table.Length >> 1) + ") = " + table.ToString());
                }
            }
            else
            {
                retval = new StringBuilder("Context Table Logger not enabled");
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
                StringBuilder table = _container.GetTable(eDBTableType.CONTEXT_TABLE);
                if (table != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.CONTEXT_TABLE + "' Length='" + (table.Length >> 1) + "'>" + table.ToString() + "</Table>");
                }
            }
            else
            {
                retval = new StringBuilder("<!-- Context Table Logger not enabled -->");
            }

            return retval;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }
    }
}
