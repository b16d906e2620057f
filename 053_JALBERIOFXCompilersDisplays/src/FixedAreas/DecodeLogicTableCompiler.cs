using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas
{
    /// <summary>
    /// Objet de compilation de la table logique de décodage. La table est compilée dans la méthode Compile , 
    /// qui doit être appelée en premier. Puis ensuite ce peut être logé en utilisant la méthode GetLog. Si les logs ne doivent 
    /// pas être compilés, il suffit de passer un argument FALSE à la méthode Compile.
    /// </summary>
    internal class DecodeLogicTableCompiler : IAreaCompiler
    {
        private IDisplayApplication _appl = null;
        private bool _logEnabled = false;
        private DisplayApplicationDB _container = null;

        /// <summary>
        /// Constructeur de l'objet
        /// </summary>
        /// <param name="appl">Référence à l'application en cours de compilation.</param>
        /// <param name="container">Référence à la table de faits.</param>
        internal DecodeLogicTableCompiler(IDisplayApplication appl, DisplayApplicationDB container)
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
            
            FixedTable decodeLogicTable = new FixedTable();

            if (_appl.Folders != null)
            {
                foreach (IFolder f in _appl.Folders)
                {
                    if (f.Pages != null)
                    {
                        foreach (IPage p in f.Pages)
                        {
                            if (p.Points != null)
                            {
                                foreach (IPoint pt in p.Points)
                                {
                                    IEnumerable<IEnumStatus> allStatuses = null;
                                    bool canBeExported = false;
                                    // Enum points export only their selected statuses. Preference
                                    // points export all their renamed statuses, because
                                    // canBeExported stays false, which means the filter is not
                                    // applied.
                                    switch (pt.Type.Id)
                                    {
                                        case PointTypeEnum.Enum:
                                            {
                                                // The cast uses "as", so a data point of the wrong
                                                // kind leaves dp null and the next line throws.
                                                IEnumDataPoint dp = pt.DataPoint as IEnumDataPoint;
                                                allStatuses = dp.EnumStatuses;
                                                canBeExported = true;
                                            }
                                            break;
                                        case PointTypeEnum.Preference:
                                            {
                                                IPreferenceDataPoint dp = pt.DataPoint as IPreferenceDataPoint;
                                                allStatuses = dp.RenamedStatuses;
                                            }
                                            break;
                                        // Every other point type is skipped and its STATUS_TABLE
                                        // offset is not touched.
                                        default: continue;
                                    }

                                    string data = _compileStatuses(allStatuses, canBeExported);
                                    string offset = "";

                                    // When there is no status data, the offset is set to an empty
                                    // string rather than left unset, so the point still gets an
                                    // explicit, empty offset.
                                    if (data.Length > 0 && !data.Equals(""))
                                    {
                                        offset = decodeLogicTable.Add(data);
                                    }
                                    ((ICompile)(pt.DataPoint as ICompile)).SetOffset(eDBTableType.STATUS_TABLE, offset);

                                }
                            }
                        }
                    }
                }
            }

            // ApplicationSchedulers is not null-checked, unlike Folders. Scheduler statuses always
            // go through the selected-only filter.
            foreach (IApplicationScheduler s in _appl.ApplicationSchedulers)
            {
                ICompilableScheduler sc = (ICompilableScheduler)s;
                string data = _compileStatuses(sc.Statuses, true);
                string offset = "";

                if (data.Length > 0 && !data.Equals(""))
                {
                    offset = decodeLogicTable.Add(data);
                }
                ((ICompile)sc).SetOffset(eDBTableType.STATUS_TABLE, offset);
            }

            _container.SetTable(eDBTableType.STATUS_TABLE, decodeLogicTable.TableStream);
            return decodeLogicTable.TableStream;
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
        /// Compile les statuts d'une donnée.
        /// </summary>
        /// <param name="statuses">Liste des statuts à compiler.</param>
        /// <param name="exportSelectedOnly">Spécifie si on ne doit exporter que les statuts sélectionnés.</param>
        /// <returns>Statuts de la donnée dans un string hexadécimal</returns>
        private string _compileStatuses(IEnumerable<IEnumStatus> statuses, bool exportSelectedOnly)
        {
            StringBuilder retval = new StringBuilder();
            ICompilableCharactersInfo info = _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            if (statuses != null)
            {
                foreach (IEnumStatus s in statuses)
                {
                    // A language preference status is exported only when it has an associated
                    // language; every other status passes this test.
                    bool allow = true;
                    ILanguagePreferenceStatus preferencestatus = s as ILanguagePreferenceStatus;
                    if (preferencestatus != null)
                    {
                        allow = !string.IsNullOrEmpty(preferencestatus.AssociatedLanguage);
                    }

                    if (allow)
                    {
                        if (!exportSelectedOnly || s.IsSelected)
                        {
                            // Each record is 1 byte of value, a 00 byte, then the status's
                            // standard string offset, so the standard string table must already be
                            // compiled.
                            retval.Append(info.ToHex(s.Value, 2));
                            retval.Append("00");
                            retval.Append(((ICompile)s).GetOffset(eDBTableType.STANDARD_STRING));
                        }
                    }
                }
            }
            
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
                StringBuilder table = _container.GetTable(eDBTableType.STATUS_TABLE);
                if (table != null)
                {
                    retval.AppendLine();
                    retval.AppendLine("DecodeLogicTable (" + (table.Length >> 1) + ") = " + table.ToString());
                }
            }
            else
            {
                retval = new StringBuilder("Decode Logic Table Logger not enabled");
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
                StringBuilder table = _container.GetTable(eDBTableType.STATUS_TABLE);
                if (table != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.STATUS_TABLE + "' Length='" + (table.Length >> 1) + "'>" + table.ToString() + "</Table>");
                }
            }
            else
            {
                retval = new StringBuilder("Decode Logic Table Logger not enabled");
            }

            return retval;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }
    }
}
