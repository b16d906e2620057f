using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas
{
    /// <summary>
    /// Objet de compilation des tables invalides. Les tables sont compilées dans la méthode Compile , 
    /// qui doit être appelée en premier. Puis ensuite elles peuvent être logées en utilisant la méthode GetLog. Si les logs ne doivent 
    /// pas être compilés, il suffit de passer un argument FALSE à la méthode Compile.
    /// </summary>
    internal class InvalidTableCompiler : IAreaCompiler
    {
        private IDisplayApplication _appl = null;
        private bool _logEnabled = false;
        private DisplayApplicationDB _container = null;

        /// <summary>
        /// Constructeur de l'objet
        /// </summary>
        /// <param name="appl">Référence à l'application en cours de compilation.</param>
        /// <param name="container">Référence à la table de faits.</param>
        internal InvalidTableCompiler(IDisplayApplication appl, DisplayApplicationDB container)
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
            // The four tables are created up front so that each one exists, and is stored, even
            // when it stays empty.
            Dictionary<eDBTableType, FixedTable> invalidTables = new Dictionary<eDBTableType, FixedTable>();
            invalidTables.Add(eDBTableType.ANALOG_INVALIDS_1, new FixedTable());
            invalidTables.Add(eDBTableType.ANALOG_INVALIDS_2, new FixedTable());
            invalidTables.Add(eDBTableType.ANALOG_INVALIDS_4, new FixedTable());
            invalidTables.Add(eDBTableType.INVALID_FP_TABLE, new FixedTable());

            if (_appl.Folders != null)
            {
                foreach (IFolder f in _appl.Folders)
                {
                    // f.Pages is not null-checked here, unlike in DecodeLogicTableCompiler.
                    foreach (IPage p in f.Pages)
                    {
                        if (p.Points != null)
                        {
                            foreach (IPoint pt in p.Points)
                            {
                                // The mapping is analog to table 1, analog multi-state to table 2,
                                // float multi-state to table 4, and float to the FP table. All
                                // other point types keep their existing offsets.
                                eDBTableType area;
                                switch (pt.Type.Id)
                                {
                                    case PointTypeEnum.N1:
                                        area = eDBTableType.ANALOG_INVALIDS_1;
                                        break;
                                    case PointTypeEnum.N2:
                                        area = eDBTableType.ANALOG_INVALIDS_2;
                                        break;
                                    case PointTypeEnum.N4:
                                        area = eDBTableType.ANALOG_INVALIDS_4;
                                        break;
                                    case PointTypeEnum.Float:
                                        area = eDBTableType.INVALID_FP_TABLE;
                                        break;
                                    default:
                                        continue;
                                }
                                INumericDataPoint dp = pt.DataPoint as INumericDataPoint;
                                ((ICompile)dp).SetOffset(area, _compileInvalidTable(area, pt.Type, dp, ref invalidTables));
                            }
                        }
                    }
                }
            }

            _container.SetTable(eDBTableType.ANALOG_INVALIDS_1, invalidTables[eDBTableType.ANALOG_INVALIDS_1].TableStream);
            _container.SetTable(eDBTableType.ANALOG_INVALIDS_2, invalidTables[eDBTableType.ANALOG_INVALIDS_2].TableStream);
            _container.SetTable(eDBTableType.ANALOG_INVALIDS_4, invalidTables[eDBTableType.ANALOG_INVALIDS_4].TableStream);
            _container.SetTable(eDBTableType.INVALID_FP_TABLE, invalidTables[eDBTableType.INVALID_FP_TABLE].TableStream);

            // The return value is the four tables concatenated in this fixed order, while each
            // table is also stored separately in the container.
            StringBuilder toReturn = new StringBuilder(invalidTables[eDBTableType.ANALOG_INVALIDS_1].TableStream.ToString());
            toReturn.Append(invalidTables[eDBTableType.ANALOG_INVALIDS_2].TableStream.ToString());
            toReturn.Append(invalidTables[eDBTableType.ANALOG_INVALIDS_4].TableStream.ToString());
            toReturn.Append(invalidTables[eDBTableType.INVALID_FP_TABLE].TableStream.ToString());

            return toReturn;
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
        /// Compile la table d'invalides spécifiée.
        /// </summary>
        /// <param name="area">Table dans laquelle placer le résultat.</param>
        /// <param name="type">Le type de point.</param>
        /// <param name="numDp">Référence à la donnée numérique.</param>
        /// <param name="invalidTables">Tables d'invalides à remplir .</param>
        /// <returns>Offset de la valeur invalide dans la table.</returns>
        private string _compileInvalidTable(eDBTableType area, IPointType type, INumericDataPoint numDp, ref Dictionary<eDBTableType, FixedTable> invalidTables)
        {
            // When SendInvalid is false, nothing is added to any table and the point's offset
            // becomes FFFF.
            string value = "FFFF";
            string offset = "FFFF";
            if (numDp.SendInvalid)
            {
                if (type.Id == PointTypeEnum.Float)
                {
                    // Float points always use the fixed pattern 0x7F810000, which is formatted as
                    // the 8 hex characters "7F810000".
                    value = ((uint)0x7F810000).ToString("X");
                }
                else
                {
                    INumericType nbType = ((IControlApplicationItem)(numDp)).ReferencedItem.Type as INumericType;
                    byte[] rawData;
                    // A type with no defined invalid value uses its maximum as the invalid marker
                    // instead.
                    if (nbType.HasInvalid)
                    {
                        rawData = Converter.ValueToRaw(nbType, nbType.Invalid, true);
                    }
                    else
                    {
                        rawData = Converter.ValueToRaw(nbType, nbType.Max, true);
                    }

                    value = BaseConverter.ByteToHex(rawData);
                }
                // Each point adds its own entry to the table whichever value it carries, subject
                // to how FixedTable.Add treats repeated data.
                offset = invalidTables[area].Add(value);
            }

            return offset;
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
                StringBuilder table1 = _container.GetTable(eDBTableType.ANALOG_INVALIDS_1);
                StringBuilder table2 = _container.GetTable(eDBTableType.ANALOG_INVALIDS_2);
                StringBuilder table4 = _container.GetTable(eDBTableType.ANALOG_INVALIDS_4);
                StringBuilder tableFP = _container.GetTable(eDBTableType.INVALID_FP_TABLE);

                // ToString is called on all four tables without null checks; empty tables are left
                // out of the text log.
                string content = table1.ToString();
                if (!content.Equals(""))
                {
                    retval.AppendLine();
                    retval.AppendLine("InvalidN1Table (" + (content.Length >> 1) + ") = " + content);
                }

                content = table2.ToString();
                if (!content.Equals(""))
                {
                    retval.AppendLine();
                    retval.AppendLine("InvalidN2Table (" + (content.Length >> 1) + ") = " + content);
                }

                content = table4.ToString();
                if (!content.Equals(""))
                {
                    retval.AppendLine();
                    retval.AppendLine("InvalidN4Table (" + (content.Length >> 1) + ") = " + content);
                }

                content = tableFP.ToString();
                if (!content.Equals(""))
                {
                    retval.AppendLine();
                    retval.AppendLine("InvalidFPTable (" + (content.Length >> 1) + ") = " + content);
                }
            }
            else
            {
                retval = new StringBuilder("Invalid Table Logger not enabled");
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
                retval = new StringBuilder();
                StringBuilder table1 = _container.GetTable(eDBTableType.ANALOG_INVALIDS_1);
                StringBuilder table2 = _container.GetTable(eDBTableType.ANALOG_INVALIDS_2);
                StringBuilder table4 = _container.GetTable(eDBTableType.ANALOG_INVALIDS_4);
                StringBuilder tableFP = _container.GetTable(eDBTableType.INVALID_FP_TABLE);
                if (table1 != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.ANALOG_INVALIDS_1 + "' Length='" + (table1.Length >> 1) + "'>" + table1.ToString() + "</Table>");
                }

                if (table2 != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.ANALOG_INVALIDS_2 + "' Length='" + (table2.Length >> 1) + "'>" + table2.ToString() + "</Table>");
                }

                if (table4 != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.ANALOG_INVALIDS_4 + "' Length='" + (table4.Length >> 1) + "'>" + table4.ToString() + "</Table>");
                }

                if (tableFP != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.INVALID_FP_TABLE + "' Length='" + (tableFP.Length >> 1) + "'>" + tableFP.ToString() + "</Table>");
                }

            }
            else
            {
                retval = new StringBuilder("<!-- Invalid Table Logger not enabled -->");
            }

            return retval;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }
    }
}
