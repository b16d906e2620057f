/*
 * Builds fingerprints of a network profile as SHA-256 hex hashes: one over the application items
 * and, when N2 Open is among the used protocols, one over the N2 regions, points and custom
 * points. The combined token is either the item hash alone or the two hashes joined by a hyphen.
 * All work happens in the constructor. The properties only return stored strings, and each
 * protocol property returns the protocol hash only when the stored protocol type matches its own,
 * otherwise null.
 */
using System;
using System.Text;
using System.Security.Cryptography;
using JALBERIO.Utilities.Hashing;
using JALBERIO.Common.Network;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Application;
using JALBERIO.Common.Skin;

namespace JALBERIO.FX.Applications
{
    public class SkinStudioTokens : ISkinStudioTokens
    {
        private string _protocolType = null;
        private string _apToken = "";
        private string _protocolToken = "";
        private string _token = "";

        /// <summary>
        /// With a null profile every token stays an empty string, and every protocol property
        /// returns null because no protocol type is recorded.
        /// </summary>
        public SkinStudioTokens(INetworkProfile netprofile)
        {
            if (netprofile != null)
            {
                StringBuilder sb = new StringBuilder();
                // Each item's key, direction, type ID, permanence flag and name are concatenated
                // with no separators, so reordering items or fields changes the hash.
                foreach (INetworkItem ni in ((INetworkProfile)netprofile).NetworkItems)
                {
                    //key
                    sb.Append(((IApplicationItem)ni).Key);
                    //direction, by its own name (ToString may give one of its aliases)
                    eDirection dir = ni.Direction;
                    sb.Append(dir == eDirection.Input ? "Input" : dir == eDirection.Output ? "Output" : dir == eDirection.Undefined ? "Undefined" : dir.ToString());
                    //type
                    sb.Append(((IApplicationItem)ni).Type.ID.ToString());
                    //perm
                    sb.Append(((IApplicationItem)ni).IsPermanent.ToString());
                    //name
                    sb.Append(((IApplicationItem)ni).Name);
                }
                _apToken = HashingUtility.HexHash(sb.ToString(), eHashModes.SHA256);

                sb = new StringBuilder();
                // Only the N2 Open flag is tested, so after construction _protocolType is either
                // N2 or null.
                if ((netprofile.UsedProtocolsFlag & eProtocolProfiles.N2Open) == eProtocolProfiles.N2Open)
                {
                    _protocolType = "N2";
                    // The profile returned for N2 Open must be an IN2FXProfile. Otherwise the as
                    // cast yields null and reading Regions throws NullReferenceException.
                    IN2FXProfile n2prof = netprofile.GetProtocolProfile(eProtocolProfiles.N2Open) as IN2FXProfile;
                    foreach (IN2Region region in n2prof.Regions)
                    {
                        String rName = ((IRegion)region).Name;
                        foreach (IN2Point point in region.Points)
                        {
                            //region name
                            sb.Append(rName);
                            //object number
                            sb.Append(point.ObjectNumber.ToString());
                            //short name
                            sb.Append(point.ShortName);
                            //long name
                            sb.Append(point.LongName);
                        }
                    }
                    
                    foreach (ICustomPoint cp in n2prof.CustomPoints)
                    {
                        //custom point item key
                        sb.Append(((IPoint)cp).Item.Key);
                        //record id
                        sb.Append(cp.RecordID);
                    }
                    
                    _protocolToken = HashingUtility.HexHash(sb.ToString(), eHashModes.SHA256);
                }

                // Without N2 Open, _protocolToken stays empty and the combined token equals the
                // item hash. With N2 Open it is the item hash, a hyphen, then the N2 hash.
                _token = _apToken;
                if (_protocolToken != "")
                {
                    _token = _token + "-" + _protocolToken;
                }
            }
        }

        #region ISkinStudioTokens Members

        public string ApplicationToken
        {
            get { return _token; }
        }

        public string ApplicationProfileToken
        {
            get { return _apToken; }
        }

        public string BACnetToken
        {
            get
            {
                if (_protocolType == "BACNET")
                {
                    return _protocolToken;
                }
                return null;
            }
        }

        public string LONToken
        {
            get 
            {
                if (_protocolType == "LON")
                {
                    return _protocolToken;
                }
                return null;
            }
        }

        public string N2Token
        {
            get
            {
                if (_protocolType == "N2")
                {
                    return _protocolToken;
                }
                return null;
            }
        }

        #endregion
    }
}
