/*
 * Holds a template's revision and GUID and the builder that makes them. TemplateInfo is read-only
 * once built. AddInfo replaces any earlier info, and GetResult returns null until AddInfo has run,
 * a case ApxManager checks for.
 */
using System;
using JALBERIO.FX.Applications.Data;

namespace JALBERIO.Common.Application.Data
{
    internal class TemplateInfo:ITemplateInfo
    {
        private string _guid;
        private string _revision;

        public TemplateInfo(string r, string g)
        {
            this._guid = g;
            this._revision = r;
        }

        #region ITemplateInfo Members

        public string Guid
        {
            get { return _guid; }
        }

        public string Revision
        {
            get { return _revision; }
        }

        #endregion
    }

    internal class TemplateInfoBuilder : UnknownBuilder, ITemplateInfoBuilder
    {
        private ITemplateInfo _info;

        public TemplateInfoBuilder()
        {
        }

        public TemplateInfoBuilder(ICompositeBuilder oCompositeBuilder)
            : base(oCompositeBuilder)
        {
        }

        #region ITemplateInfoBuilder Members

        public ITemplateInfo GetResult()
        {
            return _info;
        }

        public void AddInfo(string Guid, string Revision)
        {
            // The constructor takes revision first and GUID second, the reverse of AddInfo's
            // parameters, so they are passed by position in swapped order.
            _info = new TemplateInfo(Revision,Guid);
        }

        #endregion
    }
}
