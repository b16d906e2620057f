using System;

using JALBERIO.Network.LON;

namespace JALBERIO.FX.LONFileInfo
{
    /// <summary>
    /// Carries an integer reason code alongside the message text.
    /// </summary>
    public class DownloadException:Exception
    {
        private int _reason;

        public DownloadException(int reason,string details):base(details)
        {
            _reason=reason;
        }
        
        public int  reason
        {
            get
            {
                return _reason;
            }
        }
    }

    #region LonFXConstants
    /// <summary>
    /// File IDs and limits for FX device file transfers; the protected constructor keeps it from
    /// being instantiated outside subclasses.
    /// </summary>
    public class FXLonConstants
    {
        public  const int   ID_FILE_HWMODEL=0xFFEA;
        public  const int   ID_FILE_PROD_DATA=0xFFED;
        public  const int   ID_FILE_APP_DB=0xFFEF;
        public  const int   ID_FILE_DEVICEID=0xFFEB;

        // grezzo: sembra ci siano dei limiti sul download di parti da 16-byte strettamente alignate
        // al multiplo di 16-byte, nonostante il file da scaricare/caricare sia virtualmente senza
        // dimensione limitata (8000 byte sono stati trasferiti con successo.
        // prima di fare ulteriori approfondimenti documentarsi maggiormente, anche perchè bisogna
        // fare chiarezza su quale limitazione può dipendere dal loader piuttosto che dal dispositivo.
        public  const int   LENGTH_FILE_HWMODEL=16;  

        public  const int   MAX_NV_COUNT=0x3E;

        protected FXLonConstants()
        {
        }
    }

    #endregion LonFXConstants
}
