/*
 * N2 write modes with the implicit values 0 to 3, so default(eN2WriteMode) is ON_INIT.
 */
using System.Xml.Schema;

using JALBERIO.Common.Items;



namespace JALBERIO.Common.Devices.Gateway
{
    public enum eN2WriteMode
    {
        ON_INIT,            
        ON_VALUE_CHANGE,    
        SLOW_WRITE,         
        FAST_WRITE          
    }
}
