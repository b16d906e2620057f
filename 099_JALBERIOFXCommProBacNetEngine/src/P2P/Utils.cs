/*
 * Serializes integers big-endian, with the most significant byte at index 0. Example:
 * ToBytes(0x01020304) yields 01 02 03 04, and ToBytes((ushort)0x0A0B) yields 0A 0B.
 */
namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
   namespace Compiler
   {
      internal class Utils
      {
         public static byte[] ToBytes(int n)
         {
            byte[] result = new byte[4];
            // Each cast keeps only the low 8 bits, so a negative value yields its two's-complement
            // bytes: -2 gives FF FF FF FE.
            result[3] = (byte) (n);
            result[2] = (byte) (n >> 8);
            result[1] = (byte) (n >> 16);
            result[0] = (byte) (n >> 24);
            return result;
         }
         public static byte[] ToBytes(uint n)
         {
            byte[] result = new byte[4];
            result[3] = (byte)(n);
            result[2] = (byte)(n >> 8);
            result[1] = (byte)(n >> 16);
            result[0] = (byte)(n >> 24);
            return result;
         }

         public static byte[] ToBytes(ushort n)
         {
            byte[] result = new byte[2];
            result[1] = (byte)(n);
            result[0] = (byte)(n >> 8);
            return result;
         }

         public static byte[] ToBytes(short n)
         {
            byte[] result = new byte[2];
            // The short is promoted to int before shifting, so (short)-2 gives FF FE.
            result[1] = (byte)(n);
            result[0] = (byte)(n >> 8);
            return result;
         }
      }
   }
   
}
