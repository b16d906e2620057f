using System;
using System.Collections.Generic;
using JALBERIO.Common.Services;
using JALBERIO.Utilities.Collections.Generics;
namespace JALBERIO.FX.Devices.Services
{
    /// <summary>
    /// Base of the alarm delivery services. Name, priority, contact flag, parameters and type are
    /// fixed at construction; only DefaultMessage can be changed later.
    /// </summary>
    [Serializable]
    public abstract class Service : IService
    {
        /// <summary>
        /// Holds the service name
        /// </summary>
        string msName;

        /// <summary>
        /// Holds the service default priority
        /// </summary>
        short mshDefaultPriority;

        /// <summary>
        /// Flag to check if the add book service contacts are activated
        /// </summary>
        bool mbIsAddBookDependent;

        /// <summary>
        /// Holds the default message for this service
        /// </summary>
        string msDefaultMessage;

        /// <summary>
        /// Holds the service parameters
        /// </summary>
        IParameters moParameters;

        /// <summary>
        /// Holds the service type
        /// </summary>
        eServiceType meType;

        /// <summary>
        /// Basic construcor for the Service, shouldn't be used for the
        /// proper application, only inherited classes should use this constructor
        /// </summary>
        /// <param name="name">The service name</param>
        /// <param name="defaultPriority">The default priority</param>
        /// <param name="isAddBookDependent">Is add book dependent</param>
        /// <param name="defaultMessage">The default message</param>
        /// <param name="parameters">The parameters</param>
        /// <param name="serviceType">The service type</param>
        public Service(string name, short defaultPriority, bool isAddBookDependent, 
                       string defaultMessage, IParameters parameters, eServiceType serviceType)
        {
            msName = name;
            mshDefaultPriority = defaultPriority;
            mbIsAddBookDependent = isAddBookDependent;
            msDefaultMessage = defaultMessage;
            moParameters = parameters;
            meType = serviceType;
        }

        #region IService Members

        /// <summary>
        /// Gets the service type
        /// </summary>
        public eServiceType Type
        {
            get { return meType; }
        }

        /// <summary>
        /// Gets whether this service can be used by contacts of the addbook
        /// </summary>
        public bool CanBeUsedByContacts
        {
            get { return mbIsAddBookDependent; }
        }


        /// <summary>
        /// Gets the name of the service
        /// </summary>
        public string Name
        {
            get { return msName; }
        }

        /// <summary>
        /// Gets the service default priority
        /// </summary>
        public short DefaultPriority
        {
            get { return mshDefaultPriority; }
        }


        /// <summary>
        /// Gets the default message
        /// </summary>
        public string DefaultMessage
        {
            get { return msDefaultMessage; }
            // The only settable member, so the default message can be edited after parsing.
            set { msDefaultMessage = value; }
        }

        /// <summary>
        /// Gets the parameters
        /// </summary>
        public IParameters Parameters
        {
            get { return moParameters; }
        }

        /// <summary>
        /// Return the service id
        /// </summary>
        public string Id
        {
            // Two-character ID for each known service type. Any other type returns an empty
            // string.
            get
            {
                string service_id = "";
                switch (meType)
                {
                    case eServiceType.Email:
                        service_id = "F3";
                        break;
                    case eServiceType.Fax:
                        service_id = "F2";
                        break;
                    case eServiceType.Printer:
                        service_id = "F6";
                        break;
                    case eServiceType.Sms:
                        service_id = "F4";
                        break;
                    case eServiceType.Web:
                        service_id = "F5";
                        break;

                }
                return service_id;
            }
        }

        #endregion
    }

    /// <summary>
    /// Communication services find their location, retry count and retry interval parameters
    /// through keys supplied by each subclass, because each service numbers its parameters
    /// differently.
    /// </summary>
    [Serializable]
    public abstract class ComunicationService : Service, IComunicationService
    {
        private string _locationKey;
        private string _nOfRetriesKey;
        private string _retryIntervalKey;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="name">The service name</param>
        /// <param name="defaultPriority">The default priority</param>
        /// <param name="isAddBookDependent">Is add book dependent</param>
        /// <param name="defaultMessage">The default message</param>
        /// <param name="parameters">The parameters</param>
        /// <param name="serviceType">The service type</param>
        /// <param name="LocationKey">Parameter key</param>
        /// <param name="NOfRetriesKey">Parameter key</param>
        /// <param name="RetryIntervalKey">Parameter key</param>
        public ComunicationService(string name, short defaultPriority, bool isAddBookDependent, string defaultMessage
                                    , IParameters parameters, eServiceType serviceType, string LocationKey, string NOfRetriesKey, string RetryIntervalKey)
            : base(name, defaultPriority, isAddBookDependent, defaultMessage, parameters, serviceType)
        {
            // The keys are only stored here. A key that is absent from the parameter set shows up
            // only when a property is read.
            _locationKey = LocationKey;
            _nOfRetriesKey = NOfRetriesKey;
            _retryIntervalKey = RetryIntervalKey;
        }

        #region IComunicationService Members

        /// <summary>
        /// Gets the Location of fOPS(essentially the phone number)
        /// </summary>
        public IParameter Location
        {
            get { return Parameters.GetItemByKey(_locationKey); }
        }

        /// <summary>
        /// Gets the number of retries
        /// </summary>
        public IParameter NumberOfRetries
        {
            get { return Parameters.GetItemByKey(_nOfRetriesKey); }
        }

        /// <summary>
        /// Gets the interval between retries
        /// </summary>
        public IParameter RetryInterval
        {
            get { return Parameters.GetItemByKey(_retryIntervalKey); }
        }

        #endregion
    }

    [Serializable]
    public class FaxService : ComunicationService, IFaxService
    {
        /// <summary>
        /// Fax keys: retries "00", interval "01", location "02". The base constructor takes them in
        /// the order location, retries, interval.
        /// </summary>
        const string FAX_NUMBER_OF_RETRIES = "00";
        const string FAX_RETRY_INTERVAL = "01";
        const string FAX_LOCATION = "02";

        /// <summary>
        /// Basic construcor for the Service, shouldn't be used for the
        /// proper application, only inherited classes should use this constructor
        /// </summary>
        /// <param name="name">The service name</param>
        /// <param name="defaultPriority">The default priority</param>
        /// <param name="isAddBookDependent">Is add books dependent</param>
        /// <param name="defaultMessage">The default message</param>
        /// <param name="parameters">The parameters</param>
        public FaxService(string name, short defaultPriority, bool isAddBookDependent, string defaultMessage, IParameters parameters)
            : base(name, defaultPriority, isAddBookDependent, defaultMessage, parameters, eServiceType.Fax, FAX_LOCATION, FAX_NUMBER_OF_RETRIES, FAX_RETRY_INTERVAL)
        {
        }
    }

    /// <summary>
    /// Mail keys passed in base order: location "03", retries "01", interval "02". Keys "00", "04"
    /// and "05" are used by the properties below.
    /// </summary>
    [Serializable]
    public class MailService : ComunicationService, IMailService
    {
        /// <summary>
        /// Basic construcor for the Service, shouldn't be used for the
        /// proper application, only inherited classes should use this constructor
        /// </summary>
        /// <param name="name">The service name</param>
        /// <param name="defaultPriority">The default priority</param>
        /// <param name="isAddBookDependent">Is add books dependent</param>
        /// <param name="defaultMessage">The default message</param>
        /// <param name="parameters">The parameters</param>
        public MailService(string name, short defaultPriority, bool isAddBookDependent, string defaultMessage, IParameters parameters)
            : base(name, defaultPriority, isAddBookDependent, defaultMessage, parameters, eServiceType.Email, "03", "01", "02")
        {
        }

        /// <summary>
        /// Gets the delivery failure address parameter
        /// </summary>
        public IParameter DeliveryFailureAddress
        {
            get { return Parameters.GetItemByKey("04"); }
        }

        /// <summary>
        /// Gets the isp access parameter
        /// </summary>
        public IParameter ISPAccesParameter
        {
            get { return Parameters.GetItemByKey("05"); }
        }

        /// <summary>
        /// Gets the connection type
        /// </summary>
        public IParameter ConnectionType
        {
            get { return Parameters.GetItemByKey("00"); }
        }
    }

    /// <summary>
    /// Printer parameters use keys "00" to "06". Here data bits is "04" and parity is "05", whereas
    /// RS232Resource uses "03" for data bits and "04" for parity.
    /// </summary>
    [Serializable]
    public class PrintService : Service, IPrinterService
    {
        /// <summary>
        /// Basic construcor for the Service, shouldn't be used for the
        /// proper application, only inherited classes should use this constructor
        /// </summary>
        /// <param name="name">The service name</param>
        /// <param name="defaultPriority">The default priority</param>
        /// <param name="isAddBookDependent">Is add books dependent</param>
        /// <param name="defaultMessage">The default message</param>
        /// <param name="parameters">The parameters</param>
        public PrintService(string name, short defaultPriority, bool isAddBookDependent, string defaultMessage, IParameters parameters)
            : base(name, defaultPriority, isAddBookDependent, defaultMessage, parameters, eServiceType.Printer)
        {
        }

        /// <summary>
        /// Gets the number of columns
        /// </summary>
        public IParameter NumberOfColums
        {
            get { return Parameters.GetItemByKey("00"); }
        }

        /// <summary>
        /// Gets the boud rate parameter
        /// </summary>
        public IParameter BaudRate
        {
            get { return Parameters.GetItemByKey("01"); }
        }

        /// <summary>
        /// Gets the flow control
        /// </summary>
        public IParameter FlowControl
        {
            get { return Parameters.GetItemByKey("02"); }
        }

        /// <summary>
        /// Gets the stop bits
        /// </summary>
        public IParameter StopBits
        {
            get { return Parameters.GetItemByKey("03"); }
        }

        /// <summary>
        /// Gets the parity check
        /// </summary>
        public IParameter Parity
        {
            get { return Parameters.GetItemByKey("05"); }
        }

        /// <summary>
        /// Gets the port number
        /// </summary>
        public IParameter PortNumber
        {
            get { return Parameters.GetItemByKey("06"); }
        }

        /// <summary>
        /// Gets the data bit
        /// </summary>
        public IParameter DataBit
        {
            get { return Parameters.GetItemByKey("04"); }
        }
    }

    /// <summary>
    /// Implements the Services interface
    /// </summary>
    [Serializable]
    public class Services:ReadOnlyList<IService>, IServices
    {
        /// <summary>
        /// Basic constructor
        /// </summary>
        public Services() : base()
        {
        }

        /// <summary>
        /// Constructor with an inmutable list
        /// </summary>
        /// <param name="list">The inmutable list</param>
        public Services(IEnumerable<IService> list)
            : base(list)
        {
        }

        /// <summary>
        /// Appends a service, for the builders that fill the list one service at a time.
        /// </summary>
        public void Add(IService service)
        {
            m_innerList.Add(service);
        }

        #region IServices Members

        /// <summary>
        /// Returns a service given its type
        /// </summary>
        /// <param name="type">Type of the service</param>
        /// <returns>The service previously parsed from the fw</returns>
        public IService this[eServiceType type]
        {
            get
            {
                IService oService;

                // Linear scan that returns the first service of the given type, or null when there
                // is none. Later services of the same type are never returned by this indexer.
                for (int i = 0; i <= Count - 1; i++)
                {
                    oService = this[i];
                    if (oService.Type == type)
                    {
                        return oService;
                    }
                }
                return null;
            }
        }

        #endregion
    }

    /// <summary>
    /// SMS keys passed in base order: location "02", retries "00", interval "01". The service
    /// centre number uses "03".
    /// </summary>
    [Serializable]
    public class SmsService : ComunicationService, ISMSService
    {
        /// <summary>
        /// Basic construcor for the Service, shouldn't be used for the
        /// proper application, only inherited classes should use this constructor
        /// </summary>
        /// <param name="name">The service name</param>
        /// <param name="defaultPriority">The default priority</param>
        /// <param name="isAddBookDependent">Is add books dependent</param>
        /// <param name="defaultMessage">The default message</param>
        /// <param name="parameters">The parameters</param>
        public SmsService(string name, short defaultPriority, bool isAddBookDependent, string defaultMessage, IParameters parameters)
            : base(name, defaultPriority, isAddBookDependent, defaultMessage, parameters, eServiceType.Sms, "02", "00", "01")
        {
        }

        /// <summary>
        /// Gets the SMS service center number parameter
        /// </summary>
        public IParameter ServiceCenter
        {
            get { return Parameters.GetItemByKey("03"); }
        }
    }

    /// <summary>
    /// Web service parameters: authentication couples "00" and IP address "01". It derives directly
    /// from Service, so it has no location or retry parameters.
    /// </summary>
    [Serializable]
    public class WebService : Service, IWebService
    {
        const string WEB_AUTHENTICATION_COUPLES = "00";
        const string WEB_MC_IP_ADDRESS = "01";

        public WebService(string name, short defaultPriority, bool isAddBookDependent, string defaultMessage, IParameters parameters)
            : base(name, defaultPriority, isAddBookDependent, defaultMessage, parameters, eServiceType.Web)
        {
        }

        public IParameter AutenticationCouples
        {
            get { return Parameters.GetItemByKey(WEB_AUTHENTICATION_COUPLES); }
        }

        public IParameter IPAddress
        {
            get { return Parameters.GetItemByKey(WEB_MC_IP_ADDRESS); }
        }
    }
}
