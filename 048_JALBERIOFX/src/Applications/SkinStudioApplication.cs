/*
 * Bundles a skin profile, its skin studio tokens and a compatibility flag. All are set once by the
 * constructor, and with no setters they are read-only afterwards.
 */
using System;
using JALBERIO.Common.Skin;
using JALBERIO.Common.Application;

namespace JALBERIO.FX.Applications
{
    public class SkinStudioApplication : ISkinStudioApplication
    {
        private ISkinProfile _skinProfile;
        private ISkinStudioTokens _applicationID;
        private bool _isCompatible;
        private String m_Name;
        /// <summary>
        /// Arguments are stored as given, with no null checks. The compatibility flag comes from
        /// the caller and is not computed here.
        /// </summary>
        public SkinStudioApplication(String name, ISkinProfile skinProfile, ISkinStudioTokens ID , bool compatible)
        {
            m_Name = name;
            _skinProfile = skinProfile;
            _applicationID = ID;
            _isCompatible = compatible;
        }

        #region ISkinStudioApplication Members

        public ISkinProfile Profile
        {
            get { return _skinProfile; }
        }

        public ISkinStudioTokens Tokens
        {
            get { return _applicationID; }
        }

        public bool IsSkinCompatible
        {
            get { return this._isCompatible; }
        }

        #endregion
    }
}
