// Stand-in for the NLXTYPESDLLLib catalog access COM class: reads the catalog file (an XML list of
// the network variable and configuration property types with their fields) and decodes/encodes raw values.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;

namespace NLXTYPESDLLLib
{
    /// <summary>
    /// Imitates the catalog access class by loading the catalog XML file, and any addOn files it
    /// lists, into one table of types keyed by program ID, nv or cp kind, and index. Setting Type
    /// or Cpt selects a type, looked up first under the bare UsedProgramId and then under the empty
    /// program ID. The selected type gets a zeroed buffer of its size, and Field is reset to 0,
    /// which stands for the whole type. SetValue then loads raw bytes, Field picks a field by
    /// 1-based position, and FieldValue reads or writes that field's big-endian bytes, either as a
    /// 4-byte float or as an integer scaled by scale and add: a raw 50 with scale 0.5 and add 0
    /// reads as 25. GetValue returns a copy of the buffer, and checked failures set LastError and
    /// LastErrorString instead of throwing.
    /// </summary>
    public enum NLX_eTypeFormat { NLX_efmtCri = 0, NLX_efmtUS = 1 }

    public enum NLX_defaultformatsheme { NLX_dfsSI = 0, NLX_dfsUS = 1 }

    public interface NLCatalogAccess
    {
        string CatalogDirectory { get; set; }
        string CatalogFile { get; set; }
        void UnlockDLL(string key);
        void OpenCatalog();
        void CloseCatalog();
        bool CatalogIsOpened { get; }
        int LastError { get; }
        string LastErrorString { get; }
        void UseStandardTypeFiles();
        string UsedProgramId { get; set; }
        int Type { get; set; }
        int Cpt { get; set; }
        string CptString { get; }
        bool IsCPT { get; }
        int Field { get; set; }
        int FieldLevel { get; }
        int FieldsCount { get; }
        string FieldName { get; }
        int FieldType { get; }
        object FieldValue { get; set; }
        bool GetFieldNaN { get; }
        string FieldUnit { get; }
        void FieldRange(ref object min, ref object max);
        int EnumMembersNumber { get; }
        string EnumMember(int index, ref int value);
        void SelectFormatSI();
        void SelectFormatUS();
        string GetCurrentFormat(NLX_eTypeFormat format);
        NLX_defaultformatsheme DefaultFormatScheme { get; set; }
        void SetValue(byte[] data);
        void GetValue(ref byte[] data);
    }

    public class NLCatalogAccessClass : NLCatalogAccess
    {
        // field kinds, numbered as the catalog numbers them: Long, Double, Enum, Struct, Union, Unused
        const int FT_LONG = 0, FT_DOUBLE = 1, FT_ENUM = 2, FT_STRUCT = 3;

        class FieldDef
        {
            public string Name; public int Kind; public int Level; public int Offset; public int Size;
            public bool Signed; public double Scale = 1; public double Add; public double Min, Max;
            public string Unit = ""; public string UnitUS; public string Format = "";
            public List<KeyValuePair<int, string>> Enums = new List<KeyValuePair<int, string>>();
        }

        class TypeDef
        {
            public string Name; public int Size; public List<FieldDef> Fields = new List<FieldDef>();
        }

        string _dir, _file, _programId = "";
        bool _opened;
        int _lastError; string _lastErrorString = "";
        Dictionary<string, TypeDef> _types;
        TypeDef _current; bool _isCpt; int _type, _cpt, _field;
        byte[] _data = new byte[0];
        bool _us;
        NLX_defaultformatsheme _scheme;

        public string CatalogDirectory { get { return _dir; } set { _dir = value; } }
        public string CatalogFile { get { return _file; } set { _file = value; } }
        public void UnlockDLL(string key) { }

        public void OpenCatalog()
        {
            try
            {
                _types = new Dictionary<string, TypeDef>();
                XmlDocument doc = new XmlDocument();
                doc.Load(Path.Combine(_dir, _file));
                foreach (XmlElement t in doc.DocumentElement.SelectNodes("//type"))
                    _types[key(t.GetAttribute("program"), t.GetAttribute("kind") == "cp", int.Parse(t.GetAttribute("index")))] = readType(t);
                // types added by catalog updates: the files listed beside the catalog file
                foreach (XmlElement f in doc.DocumentElement.SelectNodes("addOn"))
                {
                    XmlDocument add = new XmlDocument();
                    add.Load(Path.Combine(_dir, f.GetAttribute("file")));
                    foreach (XmlElement t in add.DocumentElement.SelectNodes("//type"))
                        _types[key(t.GetAttribute("program"), t.GetAttribute("kind") == "cp", int.Parse(t.GetAttribute("index")))] = readType(t);
                }
                _opened = true;
                ok();
            }
            catch (Exception ex) { fail(1, ex.Message); }
        }

        public void CloseCatalog() { _opened = false; _types = null; }
        public bool CatalogIsOpened { get { return _opened; } }
        public int LastError { get { return _lastError; } }
        public string LastErrorString { get { return _lastErrorString; } }

        public void UseStandardTypeFiles() { _programId = ""; ok(); }

        public string UsedProgramId
        {
            get { return _programId; }
            set
            {
                string id = value ?? "";
                // the program ID comes as char 255, the scope character, then the ID itself
                string bare = id.Length > 2 && id[0] == (char)255 ? id.Substring(2) : id;
                bool known = false;
                foreach (string k in _types.Keys)
                    if (k.StartsWith(bare.ToUpperInvariant() + "|")) known = true;
                if (!known) { fail(3, "Unknown program ID " + bare); return; }
                _programId = id; ok();
            }
        }

        public int Type { get { return _type; } set { _type = value; select(false, value); } }
        public int Cpt { get { return _cpt; } set { _cpt = value; select(true, value); } }
        public string CptString { get { return _isCpt && _current != null ? _current.Name : ""; } }
        public bool IsCPT { get { return _isCpt; } }

        public int Field { get { return _field; } set { _field = value; } }
        public int FieldsCount { get { return _current == null ? 0 : _current.Fields.Count; } }
        public int FieldLevel { get { return _field == 0 ? 1 : currentField.Level; } }
        public string FieldName { get { return _field == 0 ? _current.Name : currentField.Name; } }
        public int FieldType { get { return _field == 0 ? FT_STRUCT : currentField.Kind; } }
        public string FieldUnit { get { return _field == 0 ? "" : (_us && currentField.UnitUS != null ? currentField.UnitUS : currentField.Unit); } }
        public int EnumMembersNumber { get { return currentField.Enums.Count; } }
        public bool GetFieldNaN { get { return currentField.Kind == FT_DOUBLE && currentField.Size == 4 && float.IsNaN(BitConverter.ToSingle(rawBytes(currentField, true), 0)); } }

        public void FieldRange(ref object min, ref object max) { min = currentField.Min; max = currentField.Max; }

        public string EnumMember(int index, ref int value)
        {
            KeyValuePair<int, string> e = currentField.Enums[index - 1];
            value = e.Key;
            return e.Value;
        }

        public object FieldValue
        {
            get
            {
                FieldDef f = currentField;
                if (f.Kind == FT_DOUBLE && f.Size == 4 && f.Scale == 1 && f.Add == 0)
                    return (double)BitConverter.ToSingle(rawBytes(f, true), 0);
                long raw = readInt(f);
                if (f.Kind == FT_LONG && f.Scale == 1 && f.Add == 0) return (int)raw;
                if (f.Kind == FT_ENUM) return (int)raw;
                return raw * f.Scale + f.Add;
            }
            set
            {
                FieldDef f = currentField;
                if (f.Kind == FT_ENUM)
                {
                    string s = Convert.ToString(value, CultureInfo.InvariantCulture);
                    foreach (KeyValuePair<int, string> e in f.Enums)
                        if (e.Value == s) { writeInt(f, e.Key); ok(); return; }
                    int n;
                    if (!int.TryParse(s, out n)) { fail(5, "Bad enum value " + s); return; }
                    writeInt(f, n); ok(); return;
                }
                double d;
                try { d = Convert.ToDouble(value, CultureInfo.CurrentCulture); }
                catch { fail(5, "Bad value " + value); return; }
                if (d < f.Min || d > f.Max) { fail(6, "Value out of range"); return; }
                if (f.Kind == FT_DOUBLE && f.Size == 4 && f.Scale == 1 && f.Add == 0)
                {
                    byte[] b = BitConverter.GetBytes((float)d);
                    Array.Reverse(b);
                    Array.Copy(b, 0, _data, f.Offset, 4);
                }
                else
                    writeInt(f, (long)Math.Round((d - f.Add) / f.Scale));
                ok();
            }
        }

        public void SelectFormatSI() { _us = false; }
        public void SelectFormatUS() { _us = true; }
        public string GetCurrentFormat(NLX_eTypeFormat format) { return _field == 0 ? "" : currentField.Format; }
        public NLX_defaultformatsheme DefaultFormatScheme
        {
            get { return _scheme; }
            set { _scheme = value; _us = value == NLX_defaultformatsheme.NLX_dfsUS; }
        }

        public void SetValue(byte[] data)
        {
            if (_current == null) { fail(2, "No type selected"); return; }
            _data = new byte[Math.Max(_current.Size, data == null ? 0 : data.Length)];
            if (data != null) Array.Copy(data, _data, data.Length);
            _field = 0;
            ok();
        }

        public void GetValue(ref byte[] data)
        {
            data = (byte[])_data.Clone();
            ok();
        }

        #region private
        FieldDef currentField { get { return _current.Fields[_field - 1]; } }

        static string key(string program, bool cp, int index)
        {
            return (program ?? "").ToUpperInvariant() + "|" + (cp ? "cp" : "nv") + "|" + index;
        }

        void select(bool cp, int index)
        {
            _isCpt = cp; _field = 0;
            string bare = _programId.Length > 2 && _programId[0] == (char)255 ? _programId.Substring(2) : _programId;
            TypeDef t;
            if (_types != null && (_types.TryGetValue(key(bare, cp, index), out t) || _types.TryGetValue(key("", cp, index), out t)))
            {
                _current = t;
                _data = new byte[t.Size];
                ok();
            }
            else
            {
                _current = null;
                fail(4, string.Format("Type {0} not found in catalog", index));
            }
        }

        static TypeDef readType(XmlElement t)
        {
            TypeDef def = new TypeDef();
            def.Name = t.GetAttribute("name");
            readFields(t, def, 1);
            foreach (FieldDef f in def.Fields)
                def.Size = Math.Max(def.Size, f.Offset + f.Size);
            return def;
        }

        static void readFields(XmlElement parent, TypeDef def, int level)
        {
            foreach (XmlElement e in parent.SelectNodes("field"))
            {
                FieldDef f = new FieldDef();
                f.Name = e.GetAttribute("name");
                f.Level = level;
                f.Kind = (int)Enum.Parse(typeof(Kinds), e.GetAttribute("type"), true);
                f.Offset = attr(e, "offset", 0);
                f.Size = attr(e, "size", 0);
                f.Signed = e.GetAttribute("signed") == "true";
                f.Scale = dattr(e, "scale", 1);
                f.Add = dattr(e, "add", 0);
                f.Min = dattr(e, "min", 0);
                f.Max = dattr(e, "max", 0);
                f.Unit = e.GetAttribute("unit");
                f.UnitUS = e.HasAttribute("unitUS") ? e.GetAttribute("unitUS") : null;
                f.Format = e.GetAttribute("format");
                foreach (XmlElement m in e.SelectNodes("enum"))
                    f.Enums.Add(new KeyValuePair<int, string>(int.Parse(m.GetAttribute("value")), m.GetAttribute("name")));
                def.Fields.Add(f);
                if (f.Kind == FT_STRUCT)
                    readFields(e, def, level + 1);
            }
        }

        enum Kinds { Long, Double, Enum, Struct, Union, Unused }

        static int attr(XmlElement e, string name, int def)
        {
            return e.HasAttribute(name) ? int.Parse(e.GetAttribute(name)) : def;
        }

        static double dattr(XmlElement e, string name, double def)
        {
            return e.HasAttribute(name) ? double.Parse(e.GetAttribute(name), CultureInfo.InvariantCulture) : def;
        }

        byte[] rawBytes(FieldDef f, bool bigEndianToHost)
        {
            byte[] b = new byte[f.Size];
            Array.Copy(_data, f.Offset, b, 0, f.Size);
            if (bigEndianToHost) Array.Reverse(b);
            return b;
        }

        long readInt(FieldDef f)
        {
            long v = 0;
            for (int i = 0; i < f.Size; i++) v = (v << 8) | _data[f.Offset + i];
            if (f.Signed && f.Size < 8 && (v & (1L << (f.Size * 8 - 1))) != 0) v -= 1L << (f.Size * 8);
            return v;
        }

        void writeInt(FieldDef f, long v)
        {
            for (int i = f.Size - 1; i >= 0; i--) { _data[f.Offset + i] = (byte)(v & 0xFF); v >>= 8; }
        }

        void ok() { _lastError = 0; _lastErrorString = ""; }
        void fail(int code, string text) { _lastError = code; _lastErrorString = text; }
        #endregion
    }
}
