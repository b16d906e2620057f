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
        Web = 5
    }
}
