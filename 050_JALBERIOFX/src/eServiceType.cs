/*
 * Defines five named values, numbered 1 through 5; default zero names none.
 */
namespace JALBERIO.FX
{
    public enum eServiceType
    {
        Sms = 1,
        /// <summary>
        /// Implicitly 2, so Printer is 4 and Web is 5.
        /// </summary>
        Email,
        Fax,
        Printer,
        Web
    }
}
