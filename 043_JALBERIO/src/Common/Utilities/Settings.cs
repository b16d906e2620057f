/*
 * Loads and saves an XML settings file kept under a special folder, inside mainFolder and then
 * appFolder, creating those directories when they are missing. Reading a missing file first writes
 * a new document containing an empty settings element under root, so later loads find it on disk.
 */
using System;
using System.Xml;
using System.IO;

namespace JALBERIO.Common.Utilities
{
    public class Settings
    {

        public static XmlDocument GetSettingDoc(Environment.SpecialFolder folder, string mainFolder, string appFolder, string filename)
        {
            // Path to file
            string path = Environment.GetFolderPath(folder);
            path = Path.Combine(path, mainFolder);
            path = Path.Combine(path, appFolder);
            // CreateDirectory builds every missing level, so both subfolders appear in one call.
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
            // Both path and filepath end up holding the full file path.
            string filepath = path = Path.Combine(path, filename);

            // Load config file
            XmlDocument doc = new XmlDocument();
            if (!File.Exists(filepath))
            {
                doc.LoadXml("<root><settings/></root>");
                doc.Save(filepath);
            }
            else
                doc.Load(filepath);

            return doc;
        }
        public static void SaveSettingDoc(Environment.SpecialFolder folder, string mainFolder, string appFolder, string filename, XmlDocument configDoc)
        {
            // Path to file
            string path = Environment.GetFolderPath(folder);
            path = Path.Combine(path, mainFolder);
            path = Path.Combine(path, appFolder);
            if (!Directory.Exists(path)) Directory.CreateDirectory(path);
            string filepath = path = Path.Combine(path, filename);
            // Save replaces any existing file at that path.
            configDoc.Save(filepath);
        }

    }
}
