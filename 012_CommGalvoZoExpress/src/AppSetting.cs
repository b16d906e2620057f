/*
 * Holds user settings in an in-memory table and falls back to the application's appSettings
 * configuration for any key the table lacks. The constructor fills the table from an XML file kept
 * beside the per-version user data folder, if that file exists. Create, Delete and Update change
 * only the table, and nothing is written to disk until Save runs. Save rewrites the whole file in
 * the same configuration/appSettings/add layout that pLoadUserSettings reads back.
 */
using System;
using System.Reflection;
using System.IO;
using System.Collections;
using System.Configuration;
using System.Text;
using System.Xml;
using System.Windows.Forms;

namespace CommGalvoZoExpress
{
  public class AppSetting
  {
    /// <summary>
    /// Read-only fallback source; Retrieve queries it only for keys missing from mUserCfg.
    /// </summary>
    private AppSettingsReader mAppCfg = new AppSettingsReader();
    /// <summary>
    /// Key to value; values loaded from the file are strings, while values added later keep
    /// whatever type the caller passed.
    /// </summary>
    private Hashtable mUserCfg = new Hashtable();

    public AppSetting()
    {
      // No file means the table starts empty and every Retrieve goes to the application
      // configuration.
      string path = pGetFilename();

      if (File.Exists(path))
        pLoadUserSettings(path);
    }

    public void Create(string key, object value)
    {
      // Loading goes through Create, so a file that repeats a key makes the constructor throw.
      if (mUserCfg.ContainsKey(key))
        throw new ApplicationException(string.Format("Key {0} is already present, can't add i twice.", key));
      mUserCfg.Add(key, value);
    }

    public void Delete(string key)
    {
      if (mUserCfg.ContainsKey(key))
        mUserCfg.Remove(key);
      else
        throw new ApplicationException("Key is already present, can't add i twice.");
    }

    public void Update(string key, object value)
    {
      if (mUserCfg.ContainsKey(key))
        mUserCfg[key] = value;
      else
        throw new ApplicationException(string.Format("Key {0} not found", key));
    }

    /// <summary>
    /// Upsert form: an existing key is overwritten, a missing one is added when autoCreate is true,
    /// otherwise the call throws.
    /// </summary>
    public void Update(string key, object value, bool autoCreate)
    {
      if (mUserCfg.ContainsKey(key))
        Update(key, value);
      else if (autoCreate)
        Create(key, value);
      else
        throw new ApplicationException(string.Format("Key {0} not found", key));
    }

    /// <summary>
    /// Lookup order is user table first, then appSettings read as a string; a key found in neither
    /// gives null, because the reader's exception is swallowed.
    /// </summary>
    public object Retrieve(string key)
    {
      if (mUserCfg == null)
      {
        return mAppCfg.GetValue(key, typeof(string));
      }
      else
      {
        if (mUserCfg.ContainsKey(key))
          return mUserCfg[key];
        else
        {
          try
          {
            return mAppCfg.GetValue(key, typeof(string));
          }

          catch (Exception)
          {
            return null;
          }
        }
      }
    }
    /// <summary>
    /// The old file is deleted first and the table is written out in full, so keys removed with
    /// Delete disappear from disk; any failure, including a null value, surfaces as an
    /// ApplicationException.
    /// </summary>
    public void Save()
    {
      string fileName = pGetFilename();

      try
      {
        File.Delete(fileName);

        XmlTextWriter w = new XmlTextWriter(fileName, Encoding.Default);

        w.IndentChar = ' ';
        w.Indentation = 2;
        w.Formatting = Formatting.Indented;

        w.WriteStartDocument(true);
        // Header comment recording the Windows user name and the local save time.
        w.WriteComment(string.Format("Saved by {0} at {1}-{2}", Environment.UserName, DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString()));

        w.WriteStartElement("configuration");

        w.WriteStartElement("appSettings");

        foreach (DictionaryEntry de in mUserCfg)
        {
          w.WriteStartElement("add");
          w.WriteAttributeString("key", de.Key.ToString());
          w.WriteAttributeString("value", de.Value.ToString());
          w.WriteEndElement();
        }

        w.WriteEndElement();

        w.WriteEndElement();

        w.WriteEndDocument();

        w.Close();
      }
      catch (Exception ex)
      {
        throw new ApplicationException(string.Format("{0} {1}", ex.Message, "Cannot save user settings."));
      }
    }

    /// <summary>
    /// Every element named add that has attributes becomes an entry, whatever its nesting, with its
    /// key and value attributes read as strings.
    /// </summary>
    private void pLoadUserSettings(string fileName)
    {
      XmlTextReader xReader = new XmlTextReader(fileName);
      xReader.DtdProcessing = DtdProcessing.Ignore;

      while (xReader.Read())
      {
        if (xReader.NodeType == XmlNodeType.Element)
        {
          if (xReader.Name == "add")
          {
            if (xReader.HasAttributes == true)
            {
              xReader.MoveToAttribute("key");
              string sKey = xReader.Value;
              xReader.MoveToAttribute("value");
              string value = xReader.Value;
              Create(sKey, value);
            }
          }
        }
      }
      xReader.Close();
    }

    /// <summary>
    /// Example: if UserAppDataPath is X\Co\Prod\1.0, its parent is X\Co\Prod and the result is
    /// X\Co\Prod\Asm.xml, where Asm is the assembly name; the file is therefore shared across
    /// product versions.
    /// </summary>
    private string pGetFilename()
    {
      // Get the assembly information.
      string assemblyName = System.Reflection.Assembly.GetCallingAssembly().GetName().Name;

      // Figure out what the name of the root config folder is.
      DirectoryInfo di = new DirectoryInfo(System.Windows.Forms.Application.UserAppDataPath);
      string roamingPath = di.Parent.FullName;

      // Build the new combined path.
      string settingsPath = Path.Combine(roamingPath, assemblyName);
      return settingsPath + ".xml";
    }
  }
}
