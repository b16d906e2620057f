/*
 * Holds one template entry as a name and a type string, both fixed at construction, plus a
 * description that stays writable. The two-argument constructor starts the description as an empty
 * string.
 */
using System;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    class TemplateObject
    {
        String _name;
        String _type;
        String _description;

        public TemplateObject(String name, String type)
        {
            _name = name;
            _type = type;
            _description = String.Empty;
        }

        public TemplateObject(String name, String type, String description)
        {
            _name = name;
            _type = type;
            _description = description;
        }

        public String Name
        {
            get { return _name; }
        }
        public String Type
        {
            get { return _type;}
        }
        public String Description
        {
            get { return _description; }
            set { _description = value; }
        }
    }
}
