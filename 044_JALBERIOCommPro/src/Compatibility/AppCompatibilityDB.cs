/*
 * Loads an XML compatibility table into memory with XmlSerializer and answers which firmware
 * revisions belong to a given family id and firmware version. The path comes from the constructor,
 * FilePath or OpenDB(string). OpenDB reads and deserializes the whole file in one pass, and IsOpen
 * becomes true only after that succeeds. GetFirmwareRevisions then walks the tree held in
 * _fxCompatibility: ProductFamily, ProgrammableModel, ProgrammableFwVersion, FwRevision. CloseDB
 * drops the loaded data, so lookups throw until OpenDB is called again.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;


namespace JALBERIO.CommPro.Compatibility
{
    class AppCompatibilityDB
    {
        /// <summary>
        /// Root of the deserialized tree; null until the first successful read and after CloseDB.
        /// </summary>
        private FXCompatibilityData     _fxCompatibility;
        /// <summary>
        /// True only between a successful read and the next CloseDB or failed read.
        /// </summary>
        private bool                    _isOpen = false;
        private string                  _filePath = string.Empty;

        /* ************************************************************************ */
        public AppCompatibilityDB()
        {
        }

        /* ************************************************************************ */
        public AppCompatibilityDB(string filePath)
        {
            // The file is read here, so a missing or malformed file makes construction itself
            // throw.
            OpenDB(filePath);
        }


        /* ************************************************************************ */
        public FXCompatibilityData FxCompatibility { get { return _fxCompatibility; } }
        public bool IsOpen { get { return _isOpen; } }
        /// <summary>
        /// Setting the path does not reload or close anything; OpenDB() must be called for the new
        /// file to be used.
        /// </summary>
        public string FilePath { get { return _filePath; } set { _filePath = value; } }


        /* ************************************************************************ */
        public void OpenDB(string filePath)
        {
            _filePath = filePath;
            OpenDB();
        }

        /* ************************************************************************ */
        public void OpenDB()
        {
            readCompatibilityData();
        }

        /* ************************************************************************ */
        public void CloseDB()
        {
            _fxCompatibility = null;
            _isOpen = false;
        }

        /* ************************************************************************ */
        public List<string> GetFirmwareRevisions(string familyId, string fwVersionId)
        {
            List<string> fwList = new List<string>();

            // A closed database throws even if data from an earlier read is still held in
            // _fxCompatibility.
            if (_isOpen == false)
            {
                throw new System.Exception("AppCompatibility Database Not Open.");
            }

            if (_fxCompatibility != null)
            {
                bool found = false;
                // Both ids are compared case-insensitively. The outer loop stops after the first
                // product family that has any model with a matching FamilyId. Every matching model
                // inside that family is still scanned, so their revisions are appended together.
                // Example: family "001A" and version "V2" add the Id of each FwRevision under that
                // model's first "V2" entry.
                foreach (ProductFamily pf in _fxCompatibility.ProductFamilies)
                {
                    foreach (ProgrammableModel pm in pf.ProgrammableModels)
                    {
                        if (0 == string.Compare(pm.FamilyId, familyId, true))
                        {
                            found = true;
                            foreach (ProgrammableFwVersion pfwv in pm.ProgrammableFwVersions)
                            {
                                if (0 == string.Compare(pfwv.Id, fwVersionId, true))
                                {
                                    foreach (FwRevision fwr in pfwv.FwRevisions)
                                    {
                                        fwList.Add(fwr.Id);
                                    }

                                    // Only the first firmware version entry with a matching id
                                    // contributes for each model.
                                    break;
                                }
                            }
                        }
                    }
                    if (found == true)
                    {
                        break;
                    }
                }
            }
            // Empty, never null, when nothing matches.
            return fwList;
        }

        /* ************************************************************************ */
        private void readCompatibilityData()
        {
            // Cleared first so a failed read leaves the database closed. _fxCompatibility keeps
            // any earlier tree, because the assignment below is skipped when an exception is
            // thrown.
            _isOpen = false;
            try
            {
                System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(FXCompatibilityData));
                System.IO.TextReader reader = new System.IO.StreamReader(_filePath);

                try
                {
                    XmlReaderSettings settings = new XmlReaderSettings();
                    // DTD declarations are skipped, and with a null resolver no external resource
                    // is fetched while parsing.
                    settings.DtdProcessing = DtdProcessing.Ignore;
                    settings.XmlResolver = null;
                    _fxCompatibility = (FXCompatibilityData)serializer.Deserialize(XmlReader.Create(reader, settings));

                    _isOpen = true;
                }
                finally
                {
                    // Runs even when deserialization throws, so the file handle is released on
                    // both paths.
                    reader.Close();
                }
            }
            catch (System.Exception ex)
            {
                // Errors reach the caller with their original type, such as a file-not-found or an
                // InvalidOperationException from the serializer.
                throw ex;
            }
        }

    }


}
