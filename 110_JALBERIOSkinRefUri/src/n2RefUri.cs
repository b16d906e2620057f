/*
 * Parses an n2 reference into a request type plus device, region, point, length and record
 * numbers. The constructor lets RefUri build the System.Uri. ParseQuery then takes the type from
 * the path or host and passes the query to the parser for that type, which splits it on '&' into
 * key/value pairs. Keys a parser does not own go to processCommonPointParameter, which handles the
 * override key and then the RefUri common keys. Each parsed value sets a found flag, and the
 * getters throw for any value whose key never appeared.
 */
namespace JALBERIO.Skin.RefUri
{
    #region Using Directives

    using System;

    #endregion

    public class N2RefUri : RefUri
    {
        /// <summary>
        /// FindRequestType yields Point, PrnPoint, Record or Unknown, and Unknown makes ParseQuery
        /// throw.
        /// </summary>
        public enum RequestType { Point, PrnPoint, Record, Points, Unknown };
        /// <summary>
        /// None stays when no o key is present; o=0 gives Release, and any other byte value gives
        /// Override.
        /// </summary>
        public enum OverrideMode {None, Override, Release}

        const string PAR_DEVICE = "d";
        const string PAR_REGION = "r";
        /// <summary>
        /// In a point query "p" is read as the point and never reaches RefUri, whose physical key
        /// is also "p"; in prn and record queries "p" sets physical.
        /// </summary>
        const string PAR_POINT = "p";
        const string PAR_LENGTH = "length";
        const string PAR_RECORD = "refexport";
        const string PAR_OVERRIDE = "o";

        /// <summary>
        /// Prn keys, each mapped to a fixed region: adf to 5, adi to 6, bd to 7.
        /// </summary>
        const string PAR_ADF = "adf";
        const string PAR_ADI = "adi";
        const string PAR_BD = "bd";

        RequestType requestType;
        byte device;
        byte region;
        byte point;
        ushort length;
        ushort record;

        /// <summary>
        /// The flags tell a parsed 0 apart from an absent key; the getters below check them.
        /// </summary>
        bool bLengthFound;
        bool bDeviceFound;
        bool bPointFound;
        bool bRegionFound;
        bool bRecordFound;

        OverrideMode overrideMode;

        public N2RefUri(string uri):base(uri)
		{
            // Any other failure, such as a missing query, a pair without '=' or a number out of
            // range, is rethrown as a UriFormatException with the URI and the original message.
            try
            {
                ParseQuery();
            }
            catch (System.UriFormatException ufe)
            {
                throw ufe;
            }
            catch (Exception ex)
            {
                throw new System.UriFormatException(string.Format("wrong N2 URI received URI={0} message={1}", uri, ex.Message));
            }
		}

        public RequestType Type
        {
            get { return requestType; }
        }

        /// <summary>
        /// Throws a plain Exception, not a UriFormatException, when neither p nor a prn key was
        /// parsed.
        /// </summary>
        public byte Point
        {
            get 
            {
                if (bPointFound)
                    return point;
                throw new Exception("Point isn't available in this N2Uri");
            }
        }

        public byte Region
        {
            get
            {
                if (bRegionFound)
                    return region;
                throw new Exception("Region isn't available in this N2Uri");
            }
        }

        public byte Device
        {
            get
            {
                if (bDeviceFound)
                    return device;
                throw new Exception("Device isn't available in this N2Uri");
            }
        }

        public OverrideMode Override
        {
            get { return overrideMode; }
        }

        public ushort Record
        {
            get
            {
                if (bRecordFound)
                    return record;
                throw new Exception("Record isn't available in this N2Uri");
            }
        }

        public ushort Length
        {
            get 
            {
                if (bLengthFound)
                    return length;
                throw new Exception("Length hasn't been Found in this N2Uri");
            }
        }

        /// <summary>
        /// Let callers test for a value before reading Length or Device, whose getters throw
        /// otherwise.
        /// </summary>
        public bool LengthFound{get{return bLengthFound;}}
        public bool DeviceFound {get {return bDeviceFound;}}

        private void ParseQuery()
        {
            requestType = FindRequestType();
            string query = uri.Query;
            // Removes the leading '?'; an empty query makes Substring throw, which the constructor
            // reports as a UriFormatException.
            query = query.Substring(1);

            switch (requestType)
            {
                case RequestType.PrnPoint:
                    ProcessPrnPointParameters(query);
                    break;

                case RequestType.Point:
                    ProcessPointParameters(query);
                    break;

                case RequestType.Record:
                    ProcessRecordParameters(query);
                    break;

                default:
                    throw new Exception("unexpected requestType");
            }
        }


		private RequestType FindRequestType()
		{
			RequestType type = RequestType.Unknown;
			switch(uri.LocalPath.ToLower())
			{
				case "prn":
					type = RequestType.PrnPoint;
					break;

				case "point":
                    type = RequestType.Point;
                    break;

				case "record":
					type = RequestType.Record;
					break;
				default:

					switch(uri.Host.ToLower())
					{
						case "point":
							type = RequestType.Point;
							break;

						case "record":
							type = RequestType.Record;
							break;

						case "prn":
							type = RequestType.PrnPoint;
							break;
					}
					break;
			}
			return type;
		}

        /// <summary>
        /// Parses d, p and r as bytes (0..255) and sets the matching flag; a repeated key
        /// overwrites the earlier value.
        /// </summary>
        private void ProcessPointParameters(string query)
        {
            string[] parameters = query.Split(PAR_SEPARATOR);

            foreach (string par in parameters)
            {
                string[] pair = par.Split('=');
                string key = pair[0].ToLower();
                string value = pair[1];
                switch (key)
                {
                    case PAR_DEVICE:
                        device = byte.Parse(value);
                        bDeviceFound = true;
                        break;

                    case PAR_POINT:
                        point = byte.Parse(value);
                        bPointFound = true;
                        break;

                    case PAR_REGION:
                        region = byte.Parse(value);
                        bRegionFound = true;
                        break;

                    default:
                        if (!processCommonPointParameter(key, value))
                            throw new System.UriFormatException(string.Format("unexpected key={0} for a Point N2 URI", key));
                        break;
                }
            }
        }


        /// <summary>
        /// Hides the base method with new, so calls made from this class handle o; every other key
        /// falls through to the RefUri keys.
        /// </summary>
        protected new bool processCommonPointParameter(string key, string value)
        {
            switch (key)
            {
                case PAR_OVERRIDE:
                    byte b = byte.Parse(value);
                    if (b == 0)
                        overrideMode = OverrideMode.Release;
                    else
                        overrideMode = OverrideMode.Override;

                    return true;
            }
            return base.processCommonPointParameter(key, value);
        }

        private void ProcessPrnPointParameters(string query)
        {
            string[] parameters = query.Split(PAR_SEPARATOR);

            foreach (string par in parameters)
            {
                // Splits on both '-' and '=', so "adf-3" and "adf=3" both give key adf and value
                // 3. A value containing '-' keeps only the part before it, e.g. "id=4-2" stores
                // "4".
                string[] pair = par.Split('-', '=');
                string key = pair[0].ToLower();
                string value = pair[1];
                bool shouldFillPoint = false;
                switch (key)
                {
                    case PAR_ADF:
                        region = 5;
                        shouldFillPoint = true;
                        break;

                    case PAR_ADI:
                        region = 6;
                        shouldFillPoint = true;
                        break;

                    case PAR_BD:
                        region = 7;
                        shouldFillPoint = true;
                        break;


                    default:
                        if (!processCommonPointParameter(key, value))
                            throw new System.UriFormatException(string.Format("unexpected key={0} for a Point N2 URI", key));
                        break;
                }
                if (shouldFillPoint)
                {
                    // The prn number is one-based: adf-3 gives region 5 and point 2.
                    point = (byte)(int.Parse(value) - 1);
                    bRegionFound = true;
                    bPointFound = true;
                }
            }
        }

        private void ProcessRecordParameters(string query)
        {
            string[] parameters = query.Split(PAR_SEPARATOR);

            foreach (string par in parameters)
            {
                string[] pair = par.Split('=');
                string key = pair[0].ToLower();
                string value = pair[1];
                switch (key)
                {
                    case PAR_LENGTH:
                        length = ushort.Parse(value);
                        bLengthFound = true;
                        break;

                    case PAR_RECORD:
                        // Read as hexadecimal without a 0x prefix, e.g. refexport=1F gives 31,
                        // while length is decimal.
                        record = ushort.Parse(value, System.Globalization.NumberStyles.AllowHexSpecifier);
                        bRecordFound = true;
                        break;

                    default:
                        // Keys other than length and refexport, d and r included, go to the common
                        // handler and throw if it does not know them.
                        if (!processCommonPointParameter(key, value))
                            throw new System.UriFormatException(string.Format("unexpected key={0} for a Point N2 URI", key));
                        break;
                }
            }
        }

    }
}
