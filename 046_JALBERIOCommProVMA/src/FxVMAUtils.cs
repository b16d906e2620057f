using System;
using System.IO;
using System.Collections.Generic;
using System.Globalization;
using System.Resources;
using System.Reflection;
using System.Threading;
using System.Xml.XPath;


namespace JALBERIO.CommPro.VMA
{
    /// <summary>  
    /// Utility class: classe di utility comune al plugin. 
    ///                Tutti i metodi sono statici cosicchè la classe non debba essere 
    ///                istanziata.
    /// </summary>
    public class FxVMAUtils
    {
        private static ResourceManager _rsm = null;
        private static CultureInfo _ci = null;

        /// <summary>
        /// The UI culture is captured once, from the thread that first touches this class. Later
        /// culture changes do not affect lookups.
        /// </summary>
        static FxVMAUtils()
        {
            _rsm = new ResourceManager("JALBERIO.CommPro.VMA.Resources.Resource", Assembly.GetExecutingAssembly());
            _ci = Thread.CurrentThread.CurrentUICulture;
        }
        /// <summary> 
        /// GetConstFromResx: metodo che restituisce il valore delle costanti definite
        /// nel file resx corrente.
        /// </summary>
        /// <param name="key">Chiave di ricerca nel file di risorse</param>
        /// <returns>Valore associato alla chiave data dal parametro key.</returns>
        public static string GetConstFromResx(string key)
        {
            string retValue = string.Empty;

            // Keys are upper-cased before lookup, so resource names must be upper-case to be
            // found.
            retValue = _GetTextFromKey(key.ToUpper());

            return retValue;
        }

        /// <summary>
        /// Reads the embedded config XML: every FamilyID value, Factor parsed with "," as decimal
        /// separator (so "0,75" gives 0.75), and SettlingTime parsed with the current culture.
        /// </summary>
        public static void ReadFxVMAConfigFile(ref List<string> familyIDs, ref float factor, ref int settlingTime)
        {
            familyIDs = new List<string>();
            factor = 0;

            NumberFormatInfo numFormatInfo = new NumberFormatInfo();

            Stream input = null;

            Assembly myAssembly = Assembly.GetExecutingAssembly();
            input = myAssembly.GetManifestResourceStream("JALBERIO.CommPro.VMA.FxVMAConfigFile.xml");

            XPathDocument document = new XPathDocument(input);
            XPathNavigator nav = document.CreateNavigator();

            XPathNodeIterator iter = nav.Select("/FxVMAConfig/FamilyIDs/FamilyID");

            while (iter.MoveNext())
                familyIDs.Add(iter.Current.Value);

            iter = nav.Select("/FxVMAConfig/Factor");
            iter.MoveNext();

            numFormatInfo.NumberDecimalSeparator = ",";
            factor = (float)Convert.ToDouble(iter.Current.Value, numFormatInfo); ;

            iter = nav.Select("/FxVMAConfig/SettlingTime");
            iter.MoveNext();

            settlingTime = Convert.ToInt32(iter.Current.Value);
        }

        /// <summary>
        /// Get a resource value from a key 
        /// </summary>
        /// <param name="key">Key text for searching in resource manager.</param>
        /// <returns>Value associated at key</returns>
        private static string _GetTextFromKey(string Key)
        {
            string Textrsm = string.Empty;
            try
            {
                // A missing key makes GetString return null rather than throw. Only lookup
                // failures, such as a missing resource set, fall back to the key text.
                Textrsm = _rsm.GetString(Key, _ci);
            }
            catch
            {
                Textrsm = Key;
            }

            return Textrsm;
        }
    }
}
