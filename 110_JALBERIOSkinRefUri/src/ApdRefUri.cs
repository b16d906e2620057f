/*
 * Parses an apd reference string into a request type, a request level and numeric indexes. The
 * constructor lets RefUri build the System.Uri. ParseUri then takes the type from the path or
 * host, the level from the order of the first query keys, and the index values from the query.
 * Keys this class does not know go to RefUri.processCommonPointParameter. Anything still
 * unmatched, and any parse failure, leaves the constructor as a UriFormatException.
 */
namespace JALBERIO.Skin.RefUri
{
    #region Using Directives

    using System;

    #endregion

    /// <summary>
    /// a class to create ApdRefUri object out of a string
    /// </summary>
    public class APDRefUri : RefUri
    {
        #region Enumerations

        /// <summary>
        /// Set by _findRequestLevel: Network unless the query starts with devindex, and Object when
        /// objectindex directly follows it.
        /// </summary>
        public enum APDRequestLevel
        {
            Network,
            Device,
            Object,
        };

        /// <summary>
        /// Unknown is the result when neither the path nor the host names a known request.
        /// </summary>
        public enum APDRequestType
        {
            CpPoint,
            NvPoint,
            CpFieldPoint,
            NvFieldPoint,
            AttributePoint,
            AttributeFieldPoint,
            Unknown,
        };

        #endregion

        #region Constants

        private const string APD_REQ_CP_POINT = "cp";
        private const string APD_REQ_CP_FIELD_POINT = "cpfield";
        private const string APD_REQ_ATTRIBUTE_POINT = "att";
        private const string APD_REQ_ATTRIBUTE_FIELD_POINT = "attfield";

        private const string PAR_INDEX = "index";
        private const string PAR_FIELDINDEX = "fieldindex";

        private const string PAR_DEVICE_INDEX = "devindex";
        private const string PAR_OBJECT_INDEX = "objectindex";
        private const string PAR_OBJECT_FIELDIDEX = "objectfieldindex";
        /// <summary>
        /// Separates the numbers in a fieldindex or objectfieldindex value, e.g. "1,4,9".
        /// </summary>
        private const char SUBINDEX_SEPARATOR = ',';

        #endregion

        #region Fields

        private APDRequestType _requestType;
        private APDRequestLevel _requestLevel;

        /// <summary>
        /// The index fields stay 0 when their key is absent, so a missing key cannot be told apart
        /// from an explicit 0.
        /// </summary>
        private ushort _index;
        private ushort _deviceindex;
        private ushort _objectindex;
        /// <summary>
        /// Null until fieldindex or objectfieldindex is seen; both keys write this same array, and
        /// the later one replaces it.
        /// </summary>
        private ushort[] _aSubIndex;

        #endregion

        #region Constructors

        public APDRefUri(string uri)
            : base(uri)
        {
            // Any other failure, such as a missing query, a pair without '=' or a value outside
            // 0..65535, is rethrown as a UriFormatException carrying the URI and the original
            // message.
            try
            {
                ParseUri();
            }
            catch (System.UriFormatException ufe)
            {
                throw ufe;
            }
            catch (Exception ex)
            {
                throw new System.UriFormatException(string.Format("wrong Lon URI received URI={0} message={1}", uri, ex.Message));
            }
        }

        #endregion

        public APDRequestType Type
        {
            get { return _requestType; }
        }

        public APDRequestLevel Level
        {
            get { return _requestLevel; }
        }

        /// <summary>
        /// the Index of the APD
        /// </summary>
        public ushort Index
        {
            get { return _index; }
        }

        public ushort[] SubIndexes
        {
            get { return _aSubIndex; }
        }

        public ushort DeviceIndex
        {
            get { return _deviceindex; }
        }

        public ushort ObjectIndex
        {
            get { return _objectindex; }
        }

        private void ParseUri()
        {
            _requestType = _findRequestType();

            _requestLevel = _findRequestLevel();

            string query = uri.Query;
            query = query.Substring(1);

            // Only the two cp types are parsed; every other type, Unknown included, throws, and
            // the constructor turns that into a UriFormatException.
            switch (_requestType)
            {
                case APDRefUri.APDRequestType.CpPoint:

                    _processQuery(query);
                    break;

                case APDRefUri.APDRequestType.CpFieldPoint:

                    _processQuery(query);
                    break;



                default:
                    throw new Exception("unexpected requestType");
            }

        }

        private APDRequestType _findRequestType()
        {
            APDRequestType type = APDRequestType.Unknown;

            switch (uri.LocalPath.ToLower())
            {


                case APD_REQ_CP_POINT:
                    type = APDRequestType.CpPoint;
                    break;

                case APD_REQ_CP_FIELD_POINT:
                    type = APDRequestType.CpFieldPoint;
                    break;

                case APD_REQ_ATTRIBUTE_POINT:
                    type = APDRequestType.AttributePoint;
                    break;

                case APD_REQ_ATTRIBUTE_FIELD_POINT:
                    type = APDRequestType.AttributeFieldPoint;
                    break;


                default:

                    switch (uri.Host.ToLower())
                    {

                        case APD_REQ_CP_POINT:
                            type = APDRequestType.CpPoint;
                            break;

                        case APD_REQ_CP_FIELD_POINT:
                            type = APDRequestType.CpFieldPoint;
                            break;

                        case APD_REQ_ATTRIBUTE_POINT:
                            type = APDRequestType.AttributePoint;
                            break;

                        case APD_REQ_ATTRIBUTE_FIELD_POINT:
                            type = APDRequestType.AttributeFieldPoint;
                            break;
                    }
                    break;
            }
            return type;
        }

        /// <summary>
        /// Reads only key names and their order. "devindex=2&amp;objectindex=5&amp;index=1" gives
        /// Object, "devindex=2&amp;index=1" gives Device, and "index=1&amp;devindex=2" gives
        /// Network because devindex is not first. When devindex is the only parameter,
        /// IndexOf(PAR_SEPARATOR) is -1 and the +1 makes it 0, so the same key is read again and
        /// the level stays Device. A first parameter without '=' makes Substring throw.
        /// </summary>
        private APDRequestLevel _findRequestLevel()
        {
            APDRequestLevel level = APDRequestLevel.Network;

            string s = uri.Query;
            s = s.Substring(1);

            int iPos = s.IndexOf("=");
            string sSub = s.Substring(0, iPos);
            switch (sSub.ToLower())
            {
                case PAR_DEVICE_INDEX:
                    level = APDRequestLevel.Device;

                    s = s.Substring(s.IndexOf(PAR_SEPARATOR) + 1);

                    iPos = s.IndexOf("=");
                    sSub = s.Substring(0, iPos);

                    switch (sSub.ToLower())
                    {
                        case PAR_OBJECT_INDEX:
                            level = APDRequestLevel.Object;
                            break;
                    }

                    break;
            }

            return level;
        }

        /// <summary>
        /// Each '&amp;'-separated pair is split on '=', and a pair without '=' fails at pair[1]. A
        /// repeated key overwrites the earlier value. Numbers are parsed as ushort, so anything
        /// outside 0..65535 throws.
        /// </summary>
        private void _processQuery(string query)
        {
            string[] parameters = query.Split(PAR_SEPARATOR);

            foreach (string par in parameters)
            {
                string[] pair = par.Split('=');
                string key = pair[0].ToLower();
                string value = pair[1];
                switch (key)
                {
                    case PAR_DEVICE_INDEX:
                        _deviceindex = ushort.Parse(value);
                        break;

                    case PAR_OBJECT_INDEX:
                        _objectindex = ushort.Parse(value);
                        break;

                    case PAR_OBJECT_FIELDIDEX:
                        _fillUpObjectSubIndex(ref _aSubIndex, value);
                        break;


                    case PAR_INDEX:
                        _index = ushort.Parse(value);
                        break;

                    case PAR_FIELDINDEX:
                        _fillUpSubIndex(ref _aSubIndex, value);
                        break;



                    default:
                        // Falls back to the common keys p, s, id and t. These are written straight
                        // to the fields, so the setters' already-specified check does not apply.
                        if (!processCommonPointParameter(key, value))
                            throw new System.UriFormatException(string.Format("unexpected key={0} for a Point N2 URI", key));
                        break;
                }
            }
        }

        /// <summary>
        /// Allocates a new array sized to the number of comma parts and parses each part, e.g.
        /// "3,0,12" gives {3, 0, 12}; an empty part, as in "3,,12", throws.
        /// </summary>
        private void _fillUpSubIndex(ref ushort[] subIndex, string val)
        {
            int iSubIndex = 0;
            string[] arrTmp = val.Split(SUBINDEX_SEPARATOR);
            subIndex = new ushort[arrTmp.GetLength(0)];
            foreach (string s in arrTmp)
            {
                subIndex[iSubIndex] = ushort.Parse(s);
                iSubIndex++;
            }
        }

        /// <summary>
        /// Works the same way as _fillUpSubIndex and, when called from _processQuery, fills the
        /// same field.
        /// </summary>
        private void _fillUpObjectSubIndex(ref ushort[] subIndex, string val)
        {
            int iSubIndex = 0;
            string[] arrTmp = val.Split(SUBINDEX_SEPARATOR);
            subIndex = new ushort[arrTmp.GetLength(0)];
            foreach (string s in arrTmp)
            {
                subIndex[iSubIndex] = ushort.Parse(s);
                iSubIndex++;
            }
        }
    }
}
