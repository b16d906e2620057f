/*
 * Gives the direction of a point: Input is 0, Output 1, Undefined 2.
 */
namespace JALBERIO.Common.Types
{
   public enum eDirection
    {
        Input=0,
        Output,
        Undefined
    }
}
