/*
 * Static helpers for the UI. They read the culture and test-team switches from
 * Config\LocalSettings.xml beside the executable, classify device families, and fetch localized
 * text from a ResourceManager. Resource keys follow two conventions, GENERIC.NAME for shared
 * strings and FORMNAME.MEMBER for form text, upper-cased before lookup. Two private methods read
 * the same two switches from a registry key instead of the XML file.
 */
using System;
using System.Text;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Client.Firmware;
using JALBERIO.FXCommProN2.Server.Interfaces;
using Microsoft.Win32;
using JALBERIO.Common.UoM;
using System.Xml;
using System.IO;

namespace JALBERIO.FXCommProN2.UI
{
    public class Utils
    {
        /// <summary>
        /// Returns en-US unless the file has a LocalSetting element whose Name child reads
        /// CultureInfo and whose Value child is 2. Any failure, such as a missing file or malformed
        /// XML, is swallowed and also yields en-US.
        /// </summary>
        public static string GetCultureInfoXml()
        {
            string straCultureImfo = "en-US";
            
            try
            {
                string sPath = Application.StartupPath + "\\Config\\LocalSettings.xml";
                FileStream fsLocalSetting = new FileStream(sPath, FileMode.Open, FileAccess.Read);
                XmlDocument hIDoc = new XmlDocument();
                // Clearing the resolver stops the document load from fetching external resources.
                hIDoc.XmlResolver = null;

                bool bCultureInfo = false;
                int iValIdx = 0;
                string strCultureInfoVal = String.Empty;


                hIDoc.Load(fsLocalSetting);	// Load the Xml file

                // Expected shape: each LocalSetting holds a Name child and a Value child; only
                // element names and inner text are compared, exactly and case-sensitively.
                XmlNodeList hIParentNodeList = hIDoc.GetElementsByTagName("LocalSetting");

                for (int iIdx = 0; iIdx < hIParentNodeList.Count; iIdx++)
                {
                    bCultureInfo = false;
                    // Scans the children for the Name marker first, then scans them again for
                    // Value, so the two children may appear in either order.
                    for (iValIdx = 0; iValIdx < hIParentNodeList[iIdx].ChildNodes.Count; iValIdx++)
                    {
                        if (hIParentNodeList[iIdx].ChildNodes[iValIdx].Name == "Name" &&
                           hIParentNodeList[iIdx].ChildNodes[iValIdx].InnerText == "CultureInfo")
                        {
                            bCultureInfo = true;
                            break;
                        }
                    }
                    if (bCultureInfo)
                    {
                        // Reached only for the first LocalSetting named CultureInfo. If it has no
                        // Value child, the value stays empty, the flag remains true, and the
                        // default below applies.
                        iValIdx = 0;
                        for (iValIdx = 0; iValIdx < hIParentNodeList[iIdx].ChildNodes.Count; iValIdx++)
                        {
                            if (hIParentNodeList[iIdx].ChildNodes[iValIdx].Name == "Value")
                            {
                                strCultureInfoVal = hIParentNodeList[iIdx].ChildNodes[iValIdx].InnerText;
                                bCultureInfo = true;
                                break;
                            }
                        }
                    }

                    if (bCultureInfo)
                    {
                        // Example: a Value of 2 gives it-IT, while 1, empty or any other text
                        // gives en-US.
                        switch (strCultureInfoVal)
                        {
                            case "1": straCultureImfo = "en-US"; break; //English
                            case "2": straCultureImfo = "it-IT"; break; //Italian
                            default: straCultureImfo = "en-US"; break;

                        }
                        break; //CultureInfo entry found, break for-loop
                    }
                }

                fsLocalSetting.Close();
                fsLocalSetting.Dispose();

                
            }
            catch { }

            return straCultureImfo;

        }

        /// <summary>
        /// Same search as GetCultureInfoXml but for the TestTeamVersion entry: true only when its
        /// Value is exactly Enabled. A missing file, a missing entry or any exception gives false.
        /// </summary>
        public static bool IsTestTeamVersionEnabledXml()
        {
            bool lreturn = false;
            try
            {
                string sPath = Application.StartupPath + "\\Config\\LocalSettings.xml";
                FileStream fsLocalSetting = new FileStream(sPath, FileMode.Open, FileAccess.Read);
                XmlDocument hIDoc = new XmlDocument();
                hIDoc.XmlResolver = null;

                //extract Testteam Version
                bool bTestTeamVersion = false;
                int iValIdx = 0;
                string strTestTeamVersion = String.Empty;
                

                hIDoc.Load(fsLocalSetting);	// Load the Xml file

                XmlNodeList hIParentNodeList = hIDoc.GetElementsByTagName("LocalSetting");

                // Stops at the first LocalSetting named TestTeamVersion, even if its value is not
                // Enabled.
                for (int iIdx = 0; iIdx < hIParentNodeList.Count; iIdx++)
                {
                    bTestTeamVersion = false;
                    for (iValIdx = 0; iValIdx < hIParentNodeList[iIdx].ChildNodes.Count; iValIdx++)
                    {
                        if (hIParentNodeList[iIdx].ChildNodes[iValIdx].Name == "Name" &&
                           hIParentNodeList[iIdx].ChildNodes[iValIdx].InnerText == "TestTeamVersion")
                        {
                            bTestTeamVersion = true;
                            break;
                        }
                    }
                    if (bTestTeamVersion)
                    {
                        iValIdx = 0;
                        for (iValIdx = 0; iValIdx < hIParentNodeList[iIdx].ChildNodes.Count; iValIdx++)
                        {
                            if (hIParentNodeList[iIdx].ChildNodes[iValIdx].Name == "Value")
                            {
                                strTestTeamVersion = hIParentNodeList[iIdx].ChildNodes[iValIdx].InnerText;
                                bTestTeamVersion = true;
                                break;
                            }
                        }
                    }

                    if (bTestTeamVersion)
                    {
                        switch (strTestTeamVersion)
                        {
                            case "Enabled": lreturn = true; break;
                            default: lreturn = false; break;
                        }
                        break; //TestTeam entry found, break for-loop
                    }
                }

                fsLocalSetting.Close();
                fsLocalSetting.Dispose();
                
            }
            catch { }

            return lreturn;
    
        }

        /// <summary>
        /// True only for the MUI2 and MUI3 families.
        /// </summary>
        public static bool IsMui(eFwDeviceFamily devFamily)
        {
            bool lResult = false;
            switch (devFamily)
            {
                case eFwDeviceFamily.eFX_Family_MUI2:
                case eFwDeviceFamily.eFX_Family_MUI3:
                    {
                        lResult = true;
                        break;
                    }
                default:
                    {
                        lResult = false;
                        break;
                    }
            }

            return lResult;
        }



        /// <summary>
        /// Forwards to the client library's Utils class of the same name.
        /// </summary>
        public static bool IsIOMDevice(string FamilyID)
        {
            return JALBERIO.FXCommProN2.Client.Utils.IsIOMDevice(FamilyID);
        }

        public static string GetGenericConstFromResx(ResourceManager RsM, string GenericConst)
        {
            string result = string.Empty;

            // Example: GenericConst ok becomes the key GENERIC.OK.
            result = Utils.GetTextFromKey(RsM, "GENERIC." + GenericConst.ToUpper());

            return result;
        }

        public static string GetFormConstFromResx(ResourceManager RsM, Form frm, string FormConst)
        {
            string result = string.Empty;

            // The whole key is upper-cased, so a form named frmMain and constant Title look up
            // FRMMAIN.TITLE.
            result = Utils.GetTextFromKey(RsM, (frm.Name + "." + FormConst).ToUpper());

            return result;
        }
        public static void SetFormTextFromResx(ResourceManager RsM, Form frm)
        {
            // The form's caption comes from the key made of its upper-cased name alone.
            frm.Text = Utils.GetTextFromKey(RsM, frm.Name.ToUpper());
        }

        public static void SetFormControlTextFromResx(ResourceManager RsM, Form frm, Control obj)
        {
            // Control text keys combine form and control names, e.g. FRMMAIN.BTNOK for control
            // btnOk on frmMain.
            obj.Text = Utils.GetTextFromKey(RsM, (frm.Name + "." + obj.Name).ToUpper());
        }

        public static string GetDeviceDescription(ResourceManager rsM, eFwDeviceFamily devFamily)
        {
            // Starts from the enum name, so families without a case below are shown by that name.
            // Listed families use rsM.GetString directly, without the key fallback of
            // GetTextFromKey.
            String ret = devFamily.ToString();

            switch (devFamily)
            {
                case eFwDeviceFamily.eFX_Family_05:
                    ret = rsM.GetString("GENERIC.FX05");
                    break;
                case eFwDeviceFamily.eFX_Family_06:
                    ret = rsM.GetString("GENERIC.FX06");
                    break;
                case eFwDeviceFamily.eFX_Family_07:
                    ret = rsM.GetString("GENERIC.FX07");
                    break;
                case eFwDeviceFamily.eFX_Family_10:
                    ret = rsM.GetString("GENERIC.FX10");
                    break;
                case eFwDeviceFamily.eFX_Family_14:
                    ret = rsM.GetString("GENERIC.FX14");
                    break;
                case eFwDeviceFamily.eFX_Family_15:
                    ret = rsM.GetString("GENERIC.FX15");
                    break;
                case eFwDeviceFamily.eFX_Family_16:
                    ret = rsM.GetString("GENERIC.FX16");
                    break;
                // 16Plus maps to the shortened key GENERIC.FX16P, and VMA below to GENERIC.FXVMA.
                case eFwDeviceFamily.eFX_Family_16Plus:
                    ret = rsM.GetString("GENERIC.FX16P");
                    break;
                case eFwDeviceFamily.eFX_Family_MD20:
                    ret = rsM.GetString("GENERIC.MD20");
                    break;
                case eFwDeviceFamily.eFX_Family_MUI2:
                    ret = rsM.GetString("GENERIC.MUI2");
                    break;
                case eFwDeviceFamily.eFX_Family_MUI3:
                    ret = rsM.GetString("GENERIC.MUI3");
                    break;
                case eFwDeviceFamily.eFX_Family_VMA:
                    ret = rsM.GetString("GENERIC.FXVMA");
                    break;
                default:
                    break;
            }

            return ret;
        }

        /// <summary>
        /// Returns the key itself only when GetString throws, for example when rsM is null or no
        /// resources can be found; a name merely absent from the resources yields GetString's null.
        /// </summary>
        public static string GetTextFromKey(ResourceManager rsM, string Key)
        {
            string result = string.Empty;

            try
            {
                result = rsM.GetString(Key);
                return result;
            }
            catch
            {
                return Key.ToString();
            }
        }

        /// <summary>
        /// Registry counterpart of GetCultureInfoXml, reading the CultureInfo value under
        /// HKEY_LOCAL_MACHINE. A missing key surfaces as a NullReferenceException and gives en-US,
        /// and a missing value falls to the default case.
        /// </summary>
        private static string GetCultureInfo()
        {
            string ret = "en-US";

            try
            {
                RegistryKey subKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\JALBERIO\FX CommPro N2Open");

                // The cast requires a string registry value; for other value kinds it throws
                // InvalidCastException, which is not caught.
                string spwd = (string)subKey.GetValue(@"CultureInfo");
                switch (spwd)
                {
                    case "1": ret = "en-US"; break; //English
                    case "2": ret = "it-IT"; break; //Italian
                    default: ret = "en-US"; break;
                }
            }
            catch (NullReferenceException) { }

            return ret;
        }

        /// <summary>
        /// Reads the same registry key; true only for the exact string Enabled, and false when the
        /// key or value is missing.
        /// </summary>
        private static bool IsTestTeamVersionEnabled()
        {
            bool ret = false;

            try
            {
                RegistryKey subKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\JALBERIO\FX CommPro N2Open");

                string spwd = (string)subKey.GetValue(@"TestTeamVersion");
                if (spwd == "Enabled")
                {
                    ret = true;
                }
            }
            catch (NullReferenceException) { }

            return ret;
        }
    }
}
