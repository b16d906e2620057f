/*
 * Static helpers that fetch localized text from a ResourceManager using upper-cased keys, and that
 * read the plugin's settings from an XML file embedded in the assembly. Text keys take the form
 * GENERIC.<name>, <form name>, or <form name>.<control or constant name>.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Resources;
using System.Windows.Forms;
using System.Xml.XPath;
using System.Reflection;
using System.IO;

namespace JALBERIO.FXCommProN2.FxVMAPlugin
{
    class FxVMAUtils
    {
        public static string GetGenericConstFromResx(ResourceManager RsM, string GenericConst)
        {
            string retValue = string.Empty;

            // For example, "MessClose" becomes the key GENERIC.MESSCLOSE.
            retValue = _GetTextFromKey(RsM, "GENERIC." + GenericConst.ToUpper());

            return retValue;
        }

        public static string GetFormConstFromResx(ResourceManager RsM, Form frm, string FormConst)
        {
            string retValue = string.Empty;

            // For a form named Mainform and the constant Title, the key is MAINFORM.TITLE.
            retValue = _GetTextFromKey(RsM, (frm.Name + "." + FormConst).ToUpper());

            return retValue;
        }

        public static void SetFormTextFromResx(ResourceManager RsM, Form frm)
        {
            frm.Text = _GetTextFromKey(RsM, (frm.Name).ToUpper());
        }

        public static void SetFormControlTextFromResx(ResourceManager RsM, Form frm, Control obj)
        {

            obj.Text = _GetTextFromKey(RsM, (frm.Name + "." + obj.Name).ToUpper());
        }


        /// <summary>
        /// The key itself is returned only when GetString throws, for example when no resource set
        /// can be found. A key that is simply absent from a loaded set gives null.
        /// </summary>
        private static string _GetTextFromKey(ResourceManager rsM, string Key)
        {
            try
            {
                return rsM.GetString(Key);
            }
            catch
            {
                return Key.ToString();
            }
        }

        /// <summary>
        /// Reads all FamilyID values, then only the first Factor and SettlingTime nodes. familyIDs
        /// and factor are reset first, while settlingTime is written only at the end.
        /// </summary>
        public static void ReadFxVMAConfigFile(ref List<string> familyIDs, 
            ref float factor, 
            ref int settlingTime)
        {
            familyIDs = new List<string>();
            factor = 0;
            System.Globalization.NumberFormatInfo nfi = new System.Globalization.NumberFormatInfo();
            System.IO.Stream configStream;
            Assembly _assembly = Assembly.GetExecutingAssembly();
            configStream = _assembly.GetManifestResourceStream("JALBERIO.FxCommProN2.FxVMAPlugin.FxVMAConfigFile.xml");
            XPathDocument xPathDoc = new XPathDocument(configStream);
            XPathNavigator nav = xPathDoc.CreateNavigator();
            XPathNodeIterator iter = nav.Select("/FxVMAConfig/FamilyIDs/FamilyID");

            while (iter.MoveNext())
            {
                familyIDs.Add(iter.Current.Value);
            }
            
            iter = nav.Select("/FxVMAConfig/Factor");
            iter.MoveNext();
            // Factor must use a comma as decimal separator, so "1,5" gives 1.5. SettlingTime is
            // parsed with the current culture.
            nfi.NumberDecimalSeparator = ",";
            factor = (float)Convert.ToDouble(iter.Current.Value, nfi);

            iter = nav.Select("/FxVMAConfig/SettlingTime");
            iter.MoveNext();
            settlingTime = Convert.ToInt32(iter.Current.Value);           
        }
    }
}
