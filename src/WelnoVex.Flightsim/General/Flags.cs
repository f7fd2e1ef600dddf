namespace WelnoVex.General
{
    /// <summary>
    /// Single bits of a flag value; bit 0 is the least significant.
    /// </summary>
    public class Flags
    {
        public bool Get(long value, int bit)
        {
            return ((value >> bit) & 1) == 1;
        }

        public void Set(ref byte value, int bit, bool state)
        {
            if (state)
                value = (byte)(value | (1 << bit));
            else
                value = (byte)(value & ~(1 << bit));
        }
    }
}
