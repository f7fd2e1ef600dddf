namespace WelnoVex.General
{
    /// <summary>
    /// Unpack returns the bits startBit to endBit (inclusive, bit 0 least significant) shifted
    /// down to bit 0; for example bits 4 to 7 of 0xA5 give 0x0A.
    /// </summary>
    public static class BitMath
    {
        public static uint Unpack(uint value, int startBit, int endBit)
        {
            int width = endBit - startBit + 1;
            uint mask = (width >= 32) ? 0xFFFFFFFF : (1u << width) - 1;
            return (value >> startBit) & mask;
        }

        public static uint Unpack(int value, int startBit, int endBit)
        {
            return Unpack((uint)value, startBit, endBit);
        }

        public static byte Unpack(byte value, int startBit, int endBit)
        {
            return (byte)Unpack((uint)value, startBit, endBit);
        }
    }
}
