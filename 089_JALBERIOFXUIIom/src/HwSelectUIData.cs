/*
 * Defines three small data holders. SupportedObjectData and SetupData take all their values in the
 * constructor and expose them only through getters. ChannelObjectData also takes its values in the
 * constructor, but its properties have setters, so they can be changed afterwards.
 */
namespace JALBERIO.FX.UI.Iom
{
    public class SupportedObjectData
    {
        private int _id; 
        private string _objKeyId; 
        private string _Name;
        /// <summary>
        /// The constructor is internal, so only code in this assembly can create instances. Other
        /// assemblies can only read the three values.
        /// </summary>
        internal SupportedObjectData(int id, string key, string name)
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

        /// <summary>
        /// The constructor below is internal, but these setters are public. Code outside the
        /// assembly cannot create an instance, yet it can change any instance it is given.
        /// </summary>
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

        internal ChannelObjectData(string key, string description, int value)
        {
            _objKeyId = key;
            _description = description;
            _value = value;
        }
    }

    public class SetupData
    {
        private string _setupType;
        private int _fwId;

        /// <summary>
        /// The constructor is public. Both values are fixed once the object is built, because
        /// neither property has a setter.
        /// </summary>
        public SetupData(string type, int fwid)
        {
            _setupType = type;
            _fwId = fwid;
        }
        public string SetupType
        {
            get { return _setupType; }
        }
        public int FwId
        {
            get { return _fwId; }
        }
    }
}
