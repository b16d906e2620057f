/*
 * Lists service kinds. Unknown is 0 and the named values run from 1 to 20 with 11 unassigned, so
 * casting 11 to this type yields an unnamed value.
 */
namespace JALBERIO.Common.Services
{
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
        LCD = 12,
        Action = 13,
        Clock = 14,
        Acknowledge = 15,
        HVAC = 16,
        Lighting = 17,
        Window = 18,
    }
}
