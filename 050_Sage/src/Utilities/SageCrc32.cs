namespace Sage.Utilities
{
    /// <summary>The standard CRC-32 (polynomial 0xEDB88320) of the low bytes of a text's characters.</summary>
    public class SageCrc32
    {
        private static readonly uint[] fTable = BuildTable();

        private static uint[] BuildTable()
        {
            uint[] lTable = new uint[256];
            for (uint i = 0; i < 256; i++)
            {
                uint lEntry = i;
                for (int j = 0; j < 8; j++)
                    lEntry = (lEntry & 1) != 0 ? (lEntry >> 1) ^ 0xEDB88320 : lEntry >> 1;
                lTable[i] = lEntry;
            }
            return lTable;
        }

        public uint ComputeChecksum(char[] aChars)
        {
            uint lCrc = 0xFFFFFFFF;
            foreach (char lChar in aChars)
                lCrc = (lCrc >> 8) ^ fTable[(lCrc ^ (byte)lChar) & 0xFF];
            return ~lCrc;
        }
    }
}
