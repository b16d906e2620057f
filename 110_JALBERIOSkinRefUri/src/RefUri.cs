/*
 * Base for the reference types: it holds the parsed System.Uri and four optional values, physical,
 * subtype, id and typeID. Subclasses fill these from the query keys p, s, id and t through
 * processCommonPointParameter. The public setters allow one assignment per value, while the query
 * parsers write the fields directly, so a key repeated in the query just overwrites.
 */
#region Using Statements
using System;

#endregion

namespace JALBERIO.Skin.RefUri
{
    public abstract class RefUri
    {
        //keys
        const string PAR_PHYSICAL = "p";
        const string PAR_SUBTYPE = "s";
        const string PAR_TYPEID = "t";
        const string PAR_ID = "id";

        /// <summary>
        /// Separates query parameters in the subclass parsers and in ToString.
        /// </summary>
        protected const char PAR_SEPARATOR = '&';

        protected System.Uri uri;
        protected string subType;
        protected string physical;
        protected string typeID;
        protected string id;

        /// <summary>
        /// new Uri throws a UriFormatException for a string it cannot parse, before any subclass
        /// parsing runs.
        /// </summary>
        protected RefUri(string uri)
        {
            this.uri = new Uri(uri);
        }

        public string Physical
        {
            get { return physical; }
            // Each setter throws once its value is non-null, whether it was set here earlier or
            // parsed from the query.
            set
            {
                if (physical != null)
                    throw new System.UriFormatException("the given URI has already a physical specified");
                physical = value;
            }
        }

        public string TypeID
        {
            get { return typeID; }
            set
            {
                if (typeID != null)
                    throw new System.UriFormatException("the given URI has already a typeID specified");
                typeID = value;
            }
        }

        public string SubType
        {
            get { return subType; }
            set
            {
                if (subType != null)
                    throw new System.UriFormatException("the given URI has already a subType specified");
                subType = value;
            }
        }

        public string ID
        {
            get { return id; }
            set
            {
                if (id != null)
                    throw new System.UriFormatException("the given URI has already an ID specified");
                id = value;
            }
        }


        /// <summary>
        /// Appends "&amp;key=value" after the full URI text, including its query, in the order p,
        /// s, id, t; e.g. a set subType "x" adds "&amp;s=x".
        /// </summary>
        public override string ToString()
        {
            string s = uri.ToString();

            if (physical != null)
                s = s + PAR_SEPARATOR + PAR_PHYSICAL + "=" + physical;

            if (subType != null)
                s = s + PAR_SEPARATOR + PAR_SUBTYPE + "=" + subType;

            if (id != null)
                s = s + PAR_SEPARATOR + PAR_ID + "=" + id;

            if (typeID != null)
                s = s + PAR_SEPARATOR + PAR_TYPEID + "=" + typeID;

            return s;
        }


        /// <summary>
        /// Expects a key that is already lowercased and returns false for any key it does not own,
        /// leaving the caller to throw.
        /// </summary>
        protected bool processCommonPointParameter(string key, string value)
        {
            switch (key)
            {
                case PAR_PHYSICAL:
                    physical = value;
                    return true;

                case PAR_SUBTYPE:
                    subType = value;
                    return true;

                case PAR_ID:
                    id = value;
                    return true;

                case PAR_TYPEID:
                    typeID = value;
                    return true;
            }
            return false;
        }
    }
}
