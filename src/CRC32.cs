/*
 * CRC-32 of a byte array, for the licence code that MyTool.CheckKey compares.
 */
namespace DaldeTro
{
    public class CRC32
    {
        public uint ComputeChecksum(byte[] bytes)
        {
            return System.IO.Hashing.Crc32.HashToUInt32(bytes);
        }
    }
}
