/*
 * Enumerates hardware object kinds with fixed numeric codes, and whether an object sits on the
 * Device or an IOM.
 */
namespace JALBERIO.FXBuilder.Express.Server.HwObjects
{
    public enum eObjectType
    {
        /// <summary>
        /// Gets the implicit value 0, so default(eObjectType) is None.
        /// </summary>
        None,
        AI=1,
        DI=2,
        DI_IC=3,
        AO=4,
        DO=5,
        UI=6,
        UI_AI=7,
        UI_DI=8,
        AI_ST2=9,
        AI_ST3=10,
        AI_ST4=11,
        DI_NEG=12,
        Counter=13,
        ThirdState=14,
    }

    public enum eObjectLocalization
    {        
      Device,
      IOM,
    }
}
