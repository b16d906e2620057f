/*
 * Builds the service configuration for one device. AddServices creates the device for an ID and
 * firmware version and stores a clone of its supported services; every other call edits that clone
 * and needs AddServices to have run first. SetServiceParameterValue walks a backslash-separated
 * parameter path and sets the value at the end of it. UpdateNestedServiceParameterCount resizes a
 * nested parameter list by cloning its first entry.
 */
using System;

using JALBERIO.Common.Services;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Application.Data;


using JALBERIO.FX.Common;
using JALBERIO.Common.Types;
using JALBERIO.Common.Trends;


namespace JALBERIO.FX.Applications.Data
{
    public class ServicesBuilder : UnknownBuilder, IServicesBuilder
    {
        #region Constructors

        public ServicesBuilder()
        {
            pInitialize();
        }

        public ServicesBuilder(ICompositeBuilder CompositeBuilder) : base(CompositeBuilder)
        {
            pInitialize();
        }
        

        private void pInitialize()
        {
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
        }




        /// <summary>
        /// Walks the rest of a path one segment at a time: "{n}" picks nested parameter n, and any
        /// other segment picks the struct field whose Key matches. For "{1}\Text", it takes nested
        /// parameter 1, recurses with "Text", finds that field and recurses with a null path, which
        /// sets the value.
        /// </summary>
        private void pSetServiceParameterValue(IParameter oParameter, string strFullParameterID, string strRelativeParameterID, string strValue)
        {
            // The end of the path is reached; the string is parsed by the parameter's type, and a
            // parameter without a type is left unchanged.
            if (string.IsNullOrEmpty(strRelativeParameterID))
            {
                if (oParameter.Type != null)
                {
                    oParameter.Value = oParameter.Type.CreateValue(strValue);
                }
                return;
            }

            string strSubIndex = null;
            string strParameter = strRelativeParameterID;
            // Splits only at the first backslash, so the remainder keeps any deeper segments for
            // the recursive call.
            int nPos = strRelativeParameterID.IndexOf('\\');
            if (nPos != -1)
            {
                strSubIndex = strRelativeParameterID.Substring(nPos + 1);
                strParameter = strRelativeParameterID.Substring(0, nPos);
            }

            if (strParameter.StartsWith("{"))
            {

                // The text between the braces must be an Int32, so "{12}" selects index 12.
                nPos = strParameter.IndexOf('}');
                string strID = strParameter.Substring(1, nPos-1);
                int nIndex = Convert.ToInt32(strID);

                IParameter oNestedParameter = oParameter.NestedParameters[nIndex];
                pSetServiceParameterValue(oNestedParameter, strFullParameterID, strSubIndex, strValue);
            }
            else
            {
                // When no field matches, the walk stops and nothing is set.
                foreach (IFieldItem oFieldItem in (oParameter as IStructItem).Fields)
                {
                    IParameter oChildParameter = oFieldItem as IParameter;
                    if (oChildParameter.Key == strParameter)
                    {
                        pSetServiceParameterValue(oChildParameter, strFullParameterID, strSubIndex, strValue);
                        break;
                    }
                }
            }
        }

        #endregion

        #region Attributes

        private IServices m_oServices;
        private IDeviceFactory m_oDeviceFactory;

        #endregion

        #region Public Methods

        /// <returns>Services</returns>
        public IServices GetResult()
        {
            return m_oServices;
        }


        /// <summary>
        /// Replaces any services built earlier.
        /// </summary>
        public void AddServices(string strDeviceID, string strDevFwVersion)
        {
            IDevice oDevice = m_oDeviceFactory.CreateDevice(strDeviceID, strDevFwVersion);
            IServices oServices = oDevice.SupportedServices;
            m_oServices = CloningUtility.Clone(oServices);
       }


        public void SetServiceParameterValue(eServiceType ServiceType, string strFullParameterID, string strValue)
        {
            string strParameter = strFullParameterID;
            string strSubIndex = null;
            IService oService = m_oServices[ServiceType];

            // The first segment names a top-level parameter of the service; the remainder, if any,
            // goes to the recursive walk.
            int nPos = strFullParameterID.IndexOf('\\');
            if (nPos != -1)
            {
                strParameter = strFullParameterID.Substring(0,nPos);
                strSubIndex = strFullParameterID.Substring(nPos+1);
            }

            IParameter oParameter = oService.Parameters.GetItemByKey(strParameter);

            pSetServiceParameterValue(oParameter, strFullParameterID, strSubIndex, strValue);
        }


        public void SetServiceDefaultMessage(eServiceType ServiceType, string strValue)
        {
            IService oService = m_oServices[ServiceType];
            oService.DefaultMessage = strValue;
        }

        /// <summary>
        /// Keeps entry 0 as a template, clears the list and adds nCount clones of it, so any
        /// differing values in other entries are lost. With nCount 0 the list ends empty, and a
        /// later call on the same parameter fails the second assertion.
        /// </summary>
        public void UpdateNestedServiceParameterCount(eServiceType ServiceType, string strParameterID, int nCount)
        {
            IService oService = m_oServices[ServiceType];
            IParameter oParameter = oService.Parameters.GetItemByKey(strParameterID);
            
            Check.Assert(oParameter.NestedParameters != null, "Services.Builder.AddNestedServiceParameter() - NestedParameters cannot be null");
            Check.Assert(oParameter.NestedParameters.Count > 0, "Services.Builder.AddNestedServiceParameter() - NestedParameters count cannot be zero");
            IParameter oCopierParameter = oParameter.NestedParameters[0];
            oParameter.NestedParameters.Clear();

            for (int nCounter = 0; nCounter < nCount; nCounter++)
            {
                IParameter oNespedParameter = JALBERIO.Utilities.Cloning.CloningUtility.Clone<IParameter>(oCopierParameter);
                oParameter.NestedParameters.Add(oNespedParameter);
            }
        }


        #endregion

    }
}
