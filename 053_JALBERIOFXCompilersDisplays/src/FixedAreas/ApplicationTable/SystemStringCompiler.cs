using System;
using System.Linq;
using System.Text;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// Objet de compilation de la table d'index des chaînes d'application. La table est compilée dans la méthode Compile , 
    /// qui doit être appelée en premier. Puis ensuite ce peut être logé en utilisant la méthode GetLog. Si les logs ne doivent 
    /// pas être compilés, il suffit de passer un argument FALSE à la méthode Compile.
    /// </summary>
    internal class SystemStringCompiler : IAreaCompiler
    {
        private IDisplayApplication _appl = null;
        private bool _logEnabled = false;
        private ApplicationTable _container = null;

        /// <summary>
        /// Constructeur de l'objet
        /// </summary>
        /// <param name="appl">Référence à l'application en cours de compilation.</param>
        /// <param name="table">Référence à la table d'application dans laquelle compiler les données.</param>
        internal SystemStringCompiler(IDisplayApplication appl, ApplicationTable table)
        {
            _appl = appl;
            _logEnabled = false;
            _container = table;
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
        /// <param name="logEnabled">Eanble/disable log</param>
        /// <returns>Contenu compilé, stocké sous la forme d'une StringBuilder.</returns>
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;
            // Only the master language is read, so the system string entries follow its
            // ApplicationSystemTexts list; other languages contribute nothing here.
            IApplicationLanguage currentLanguage = _appl.Languages.GetMasterLanguage();

            StringBuilder retval = new StringBuilder();

            // The cast uses "as", so a CharactersInfo that does not implement
            // ICompilableCharactersInfo leaves info null and the first ToHex call throws.
            ICompilableCharactersInfo info = _appl.Display.CharactersInfo as ICompilableCharactersInfo;

            // Area header: the type byte 42 followed by the entry count, each written as two hex
            // characters. The count is one byte wide, so it is only meaningful up to 255 texts.
            retval.Append(info.ToHex(42, 2));
            retval.Append(info.ToHex((long)currentLanguage.ApplicationSystemTexts.Count, 2));
            // Each entry is capability id (1 byte), text id (1 byte) and a string offset (4 hex
            // characters), so n texts give 2 + 2 + 8n hex characters. For example, 3 texts give 28
            // characters, which is 14 bytes.
            foreach (IApplicationSystemText text in currentLanguage.ApplicationSystemTexts)
            {
                retval.Append(info.ToHex((long)text.Capability.Id, 2));
                retval.Append(info.ToHex((long)text.Id, 2));
                // The offset is read from the standard string table, so that table must be
                // compiled before this one or every entry falls back to FFFF.
                string offset = ((ICompile)text).GetOffset(eDBTableType.STANDARD_STRING);
                // A text with no string offset is written as FFFF, which keeps every entry the
                // same width.
                if (offset == null) offset = "FFFF";
                retval.Append(offset);
            }

            // The area is stored in the container before returning, which is what GetLog reads
            // later; calling GetLog before Compile reads whatever the container already holds.
            _container.SetArea(eDBTableType.SYSTEM_STRING, retval);
            return retval;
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
                retval.AppendLine();
                string table = _container.GetArea(eDBTableType.SYSTEM_STRING).ToString();
                // Length >> 1 turns the count of hex characters into a byte count, because each
                // byte is written as two characters.
                retval.AppendLine("System Strings Area (" + (table.Length >> 1) + ") = " + table);
            }
            else
            {
                retval = new StringBuilder("System Strings Area Logger not enabled");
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
                string table = _container.GetArea(eDBTableType.SYSTEM_STRING).ToString();
                retval.AppendLine("<Area Type='" + eDBTableType.SYSTEM_STRING + "' Length='" + (table.Length >> 1) + "'>" + table + "</Area>");
            }
            else
            {
                retval = new StringBuilder("<!-- System Strings Area Logger not enabled -->");
            }

            return retval;

        }
    }
}
