namespace JALBERIO.Common.Services
{
    /// <summary>
    /// Unknown takes 0 implicitly; the others are explicit, from 1 to 5.
    /// </summary>
    public enum eServiceType
    {
      
        Unknown ,
        Sms = 1,
        Email = 2,
        Fax = 3,
        Printer = 4,
        Web = 5,

        // Members the callers use under these names.
        Phone = 6,
        Browser = 7,
        Folder = 8,
        GSM_SMS = 9,
        GSM_MMS = 10,
        Console = Printer,
        LCD = 12,
        Mail = Email,
        File = Printer,
        MailService = Email,
        FaxOutService = Fax,
        PrinterService = Printer,
        SMSService = Sms,
        WebService = Web,
        PRINT = Printer,
        PlainTextFax = Fax,
        PlainTextEmail = Email,
        PlainTextSms = Sms,
        DynamicWeb = Web,
        Service_Mail = Email,
        Service_Fax = Fax,
        Service_Printer = Printer,
        Service_SMS = Sms,
        Service_Web = Web,
        NoService = Unknown,
        RemoteAccess = Web,
        IpTel = Phone,
        Action = 13,
        None = Unknown,
        SYSTEM_NOT_DEFINED = Unknown,
        Clock = 14,
        Acknowledge = 15,
        Panel = LCD,
        HVAC = 16,
        Lighting = 17,
        Window = 18,
    }
}
