using System;
using System.Globalization;

namespace WelnoVex.Flightsim.Common
{
    public static class FSFormat
    {
        /// <summary>
        /// Pads value with pad to the width: a positive width pads on the right (left-justified
        /// column), a negative one on the left (right-justified). Longer values are not cut.
        /// </summary>
        public static string Pad(string value, int width, string pad)
        {
            string result = value;
            while (result.Length < Math.Abs(width))
            {
                if (width > 0)
                    result = result + pad;
                else
                    result = pad + result;
            }
            return result;
        }

        public static string Pad(int value, int width, string pad)
        {
            return Pad(value.ToString(), width, pad);
        }

        public static string Angle(double degrees)
        {
            return degrees.ToString("0.00", NumberFormatInfo.InvariantInfo) + "\u00B0";
        }
    }
}
