using System;
using System.Linq;
using System.Text;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas
{
    /// <summary>
    /// Objet de compilation de la table de clignotement. La table est compilée dans la méthode Compile , 
    /// qui doit être appelée en premier. Puis ensuite ce peut être logé en utilisant la méthode GetLog. Si les logs ne doivent 
    /// pas être compilés, il suffit de passer un argument FALSE à la méthode Compile.
    /// </summary>
    internal class BlinkTableCompiler : IAreaCompiler
    {
        private DisplayApplicationDB _container = null;
        private IDisplayApplication _appl = null;
        private bool _logEnabled = false;

        /// <summary>
        /// Constructeur de l'objet
        /// </summary>
        /// <param name="displayAppl">Référence à l'application en cours de compilation.</param>
        /// <param name="container">Référence à la table de faits.</param>
        internal BlinkTableCompiler(IDisplayApplication displayAppl, DisplayApplicationDB container)
        {
            _appl = displayAppl;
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
            FixedTable blinkingTable = new FixedTable();
            ICompilableCharactersInfo info = _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            if (_appl.ApplicationLeds != null)
            {
                foreach (IApplicationLed led in _appl.ApplicationLeds)
                {
                    if (led.LedConditions != null)
                    {
                        foreach (ILedCondition cond in led.LedConditions)
                        {
                            IPage p = cond.Source as IPage;
                            // Conditions whose source is a page are skipped entirely and get no
                            // entry in the table.
                            if (p == null) // Dès qu'on a une condition non page, il faut l'inscrire dans la table.
                            {
                                StringBuilder retval = new StringBuilder();
                                foreach (ILedConditionMode ledCondMode in cond.BlinkingModes)
                                {
                                    // Static modes are left out, so a condition whose modes are
                                    // all static still adds an empty entry and gets an offset.
                                    if (ledCondMode.BlinkingMode.Id != BlinkingModeEnum.On)
                                    {
                                        retval.Append(info.ToHex(ledCondMode.State.Value, 2));
                                        retval.Append(info.ToHex((ledCondMode.BlinkingMode as IFirmwareItem).FirmwareCode, 2));
                                    }
                                }

                                ((ICompile)led).SetOffset(eDBTableType.BLINKING_TABLE, blinkingTable.Add(retval.ToString()));
                            }
                        }
                    }
                }
            }

            // The table is stored in the container so that GetLog and other compilers can read it
            // after Compile.
            _container.SetTable(eDBTableType.BLINKING_TABLE, blinkingTable.TableStream);
            return blinkingTable.TableStream;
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
                StringBuilder table = _container.GetTable(eDBTableType.BLINKING_TABLE);
                if (table != null)
                {
                    retval.AppendLine();
                    retval.AppendLine("BlinkTable (" + (table.Length >> 1) + ") = " + table.ToString());
                }
            }
            else
            {
                retval = new StringBuilder("Blink Table Logger not enabled");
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
                StringBuilder table = _container.GetTable(eDBTableType.BLINKING_TABLE);
                if (table != null)
                {
                    retval.AppendLine("<Table Type='" + eDBTableType.BLINKING_TABLE + "' Length='" + (table.Length >> 1) + "'>" + table.ToString() + "</Table>");
                }
            }
            else
            {
                retval = new StringBuilder("<!-- Blink Table Logger not enabled -->");
            }

            return retval;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _appl = app;
        }

    }
}
