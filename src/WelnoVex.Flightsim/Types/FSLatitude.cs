/*
 * Stores one latitude as signed decimal degrees and converts it to and from the other encodings
 * used around it: degree-and-decimal-minute text, the 32-bit scenery record integer, a 64-bit
 * FSUIPC value and free-form XML text. Value switches between DDM and decimal text according to
 * DefinedUnits.Coordinates, which it reads anew on each access.
 */
using System;
using System.Text;

namespace WelnoVex.Flightsim.Types
{
    using Enumerations;
    using General;
    using Common;

    [Serializable]
    public class FSLatitude
    {
        /// <summary>
        /// Positive is north and negative is south; every other form is derived from this one
        /// number.
        /// </summary>
        private double latitude;
        private int fsuipcOffset = 0x560;

        public FSLatitude()
        {
            this.latitude = 0;
        }
        public double Decimal
        {
            get { return this.latitude; }
            set { this.latitude = value; }
        }
        public string DDM
        {
            get
            {
                // Example: -12.5 gives "S12 30.000000". The sign becomes the letter, 12 is the
                // whole degrees, and 0.5 × 60 = 30 minutes is printed with six decimals, with no
                // space after the letter.
                StringBuilder _sb = new StringBuilder();
                double _lat = this.latitude;
                if(_lat <0)
                {
                    _lat = -_lat;
                    _sb.Append("S");
                }
                else
                {
                    _sb.Append("N");
                }
                int _deg = (int)Math.Abs(_lat);
                double _min = (_lat - _deg) * 60.0;
                _sb.Append(_deg.ToString("00") + " " + _min.ToString("00.000000", System.Globalization.NumberFormatInfo.InvariantInfo));
                return _sb.ToString();
            }
            set
            {
                // Accepts text such as "N12 30.5" or "N12 30.5'". The letter picks the sign, a
                // trailing apostrophe is dropped, and the text after the letter is split into
                // degrees and minutes, giving 12 + 30.5/60 = 12.508333. An empty string makes
                // Substring throw, and a missing space or a letter other than N or S also throws.
                int sign = 0;

                string ordinal = value.Substring(0, 1).ToUpper();
                if (value.Substring(value.Length - 1, 1) == "'")
                {
                    value = value.Substring(0, value.Length - 1);
                }
                switch (ordinal)
                {
                    case "N":
                        sign = 1;
                        break;
                    case "S":
                        sign = -1;
                        break;
                    default:
                        throw new Exception("Invalid Format.  Ordinal must be N or S");
                }
                double deg;
                double min;
                if (value.IndexOf(' ') != -1)
                {
                    value = value.Substring(1);
                    deg = Double.Parse(Common.NthField(value, " ", 1), System.Globalization.NumberFormatInfo.InvariantInfo);
                    min = Double.Parse(Common.NthField(value, " ", 2), System.Globalization.NumberFormatInfo.InvariantInfo);

                    this.latitude = sign * (deg + min / 60.0);
                }
                else
                {
                    throw new Exception("Format is wrong no space found");
                }
            }
        }

        public int Bgl
        {
            set
            {
                // The integer is scaled so that 536870912 maps to 180, and both branches then give
                // 90 minus that scaled value. For example, 0 → 90, 134217728 → 45, 268435456 → 0
                // and 536870912 → -90.
                double _value = value * 180.0 / 0x20000000;
                if (_value > 90)
                {
                    this.latitude = -(_value - 180 + 90);
                }
                else
                {
                    this.latitude = 90 - _value;
                }
            }
        }
        public string Xml
        {
            set
            {
                // Empty text means 0. Text starting with N or S goes through the DDM parser;
                // anything else is parsed as a number in the current culture.
                if (value == String.Empty)
                {
                    this.Decimal = 0;
                }
                else
                {
                    string ordinal = value.Substring(0, 1).ToUpper();
                    if (ordinal == "N" || ordinal == "S")
                    {
                        this.DDM = value;
                    }
                    else
                    {
                        this.Decimal = Double.Parse(value);
                    }
                }
            }
        }
        public long FSUIPC
        {
            // A linear scale on which 90 degrees maps to 4.2957189152768E+16; the getter truncates
            // toward zero when it casts to long.
            get { return (long)(this.latitude / 90.0 * 4.2957189152768E+16); }
            set { this.latitude = (double)value * 90.0 / 4.2957189152768E+16; }
        }
        public int FSUIPCOffset
        {
            get { return this.fsuipcOffset; }
        }
        public string Value
        {
            get
            {
                if (DefinedUnits.Coordinates == CoordinateUnits.DDM)
                {
                    return this.DDM;
                }
                else
                {
                    // Prints at least one and at most six decimals, so 12.5 prints "12.5" and -45
                    // prints "-45.0".
                    return this.Decimal.ToString("###0.0#####");
                }
            }
            set
            {
                if (DefinedUnits.Coordinates == CoordinateUnits.DDM)
                {
                    this.DDM = value;
                }
                else
                {
                    this.Decimal = Double.Parse(value);
                }
            }

        }

    }
}
