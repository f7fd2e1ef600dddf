/*
 * Converts a region ident of up to two characters to and from the integer stored in BGL records,
 * using base 38 over the characters in elements.
 */
using System;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Types
{
    public class FSRegion
    {
        private int region;

        public int Bgl
        {
            get { return region; }
            set { region = value; }
        }

        public string ID
        {
            get { return decode(region); }
            set { region = encode(value); }
        }

        /// <summary>
        /// Indexes 0 and 1 are spaces, 2 to 11 are the digits, and 12 to 37 are A to Z.
        /// </summary>
        private string elements = "  0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ";

        private string decode(int input)
        {
            char[] result = new char[2];

            if (input == 0)
                return String.Empty;

            int i;

            // Produces at most two base-38 digits, least significant first. For example, 469 gives
            // 469 % 38 = 13 (B) and then 12 (A), so "BA", which is reversed to "AB".
            for (i = 0; (i < 2) && (input > 0); input /= 38, i++)
            {
                result[i] = elements[input % 38];
            }

            string strResult = new string(result);

            strResult = WelnoVex.General.Common.NthField(strResult, "\0", 1);

            // Strings are backwards in BGL
            return WelnoVex.General.Common.ReverseString(strResult);
        }

        private int encode(string ident)
        {
            int result;
            int pos;
            int c;

            if (ident.Length == 0)
                return 0;

            result = 0;

            for (pos = 0; pos < ident.Length; pos++)
            {
                c = ident[pos];

                // Maps '0'..'9' to 2..11 and 'A'..'Z' to 12..37, matching elements. For example,
                // "AB" gives (12*38 + 13)*38 = 17822, and the final division by 38 leaves 469.
                if (c < 58)
                    c -= 46;
                else if (c > 64)
                    c -= 53;

                result = (result + c) * 38;
            }

            result /= 38;

            return result;
        }

    }
}
