using System;
using System.Text;

namespace WelnoVex.Flightsim.Common
{
    public static class FSConvert
    {
        /// <summary>
        /// The meridian circumference FSMath.OffsetCoords uses, so a distance north gives the
        /// same change of latitude there and in FSMath.terminalCoords.
        /// </summary>
        private const double earthCircumference = 40007000;

        public static double DegreesToRadians(double degrees)
        {
            return degrees * Math.PI / 180.0;
        }

        public static double RadiansToDegrees(double radians)
        {
            return radians * 180.0 / Math.PI;
        }

        /// <summary>
        /// Distance in meters to the central angle in radians on the sphere.
        /// </summary>
        public static double MetersToDrad(double meters)
        {
            return meters / earthCircumference * 2.0 * Math.PI;
        }

        public static double DradtoMeters(double radians)
        {
            return radians / (2.0 * Math.PI) * earthCircumference;
        }

        /// <summary>
        /// A BGL angle is a 16-bit fraction of a full turn. It is read unsigned, so the result
        /// runs from 0 up to 360: 0x4000 gives 90 and 0xC000 (-16384 as a short) gives 270.
        /// </summary>
        public static double BglAngleToDegrees(short angle)
        {
            return (ushort)angle * 360.0 / 65536.0;
        }

        /// <summary>
        /// BGL frequencies are held in hertz; the result is in MHz, so 118300000 gives 118.3.
        /// </summary>
        public static double BglFreqToDecimal(int frequency)
        {
            return frequency / 1000000.0;
        }

        /// <summary>
        /// Turns the hex pairs of BitConverter.ToString ("41-42-00") back into text, one
        /// character per byte. With stopAtNull the text ends at the first zero byte, otherwise
        /// zero bytes are kept as '\0'.
        /// </summary>
        public static string ConvertBitString(string bitString, bool stopAtNull)
        {
            StringBuilder result = new StringBuilder();
            if (bitString.Length == 0)
                return string.Empty;

            foreach (string pair in bitString.Split('-'))
            {
                byte value = Convert.ToByte(pair, 16);
                if (stopAtNull && value == 0)
                    break;
                result.Append((char)value);
            }
            return result.ToString();
        }
    }
}
