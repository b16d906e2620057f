/*
 * Defines three data holders. SupportedObjectData is read-only after construction,
 * ChannelObjectData can be changed through its setters, and SetupData pairs a setup type string
 * with an integer firmware id.
 */
using System;
namespace JALBERIO.FX.UI.NetworkViewer
{
    public class SupportedObjectData
    {
        private int _id;
        private string _objKeyId;
        private string _Name;

        /// <summary>
        /// Only code in the same assembly can create instances, and nothing can change the values
        /// afterwards.
        /// </summary>
        internal SupportedObjectData (int id, string key, string name)
        {
            _id = id;
            _objKeyId = key;
            _Name = name;
        }

        public int Id
        {
            get { return _id; }
        }
        public string ObjKeyId
        {
            get { return _objKeyId; }
        }
        public string Name
        {
            get { return _Name; }
        }

    }

    public class ChannelObjectData
    {
        private string _objKeyId;
        private string _description;
        private int _value;

        public string ObjKeyId
        {
            get { return _objKeyId; }
            set { _objKeyId = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public int Value
        {
            get { return _value; }
            set { _value = value; }
        }

        /// <summary>
        /// Construction is limited to the same assembly, but any caller holding an instance may
        /// rewrite all three values through the setters.
        /// </summary>
        internal ChannelObjectData (string key, string description, int value)
        {
            _objKeyId = key;
            _description = description;
            _value = value;
        }
    }
    /// <summary>
    /// This class stores the Type of Setup and it's value.
    /// Currently it is FW ID.
    /// </summary>
    public class SetupData
    {
        private string _setupType;
        private int _fwId;

        /// <summary>
        /// Unlike the other two classes, this one can be constructed from any assembly.
        /// </summary>
        public SetupData (string type, int fwid)
        {
            _setupType = type;
            _fwId = fwid;
        }

        public string SetupType { get { return _setupType; } }
        public int FwId { get { return _fwId; } }
    }
}
