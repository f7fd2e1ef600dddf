/*
 * Distance value kept internally in meters as a double. Bgl reads and writes it as a float, and
 * Xml parses text with an optional unit suffix. Meters and Feet convert with rounding. Format and
 * Value switch on the global Common.DefinedUnits.Dimension setting, so callers read, write and
 * format in the configured unit.
 */
using System;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Types
{
    public struct FSDimension
    {
        private double distance;

        public float Bgl
        {
            get { return (float)distance; }
            set { distance = value; }
        }

        public string Xml
        {
            set
            {
                // The last character, upper-cased, picks the unit. F divides feet by 3.2808..., N
                // multiplies nautical miles by 1852, M is meters, and any other character parses
                // the whole string as meters. For example, "100f" gives 30.48 and "2N" gives 3704.
                // An empty string makes Substring throw, and Double.Parse uses the current
                // culture.
                string type = value.Substring(value.Length - 1, 1).ToUpper();
                switch (type)
                {
                    case "F":
                        distance = Double.Parse(value.Substring(0, value.Length - 1)) / 3.28083989501312;
                        break;

                    case "N":
                        distance = Double.Parse(value.Substring(0, value.Length - 1)) * 1852d;
                        break;

                    case "M":
                        distance = Double.Parse(value.Substring(0, value.Length - 1));
                        break;

                    default:
                        distance = Double.Parse(value);
                        break;
                }
            }
        }

        public double Meters
        {
            // Rounded to two places with ties to even, so a stored 0.125 reads back as 0.12. The
            // stored value itself is not rounded.
            get { return Math.Round(distance, 2, MidpointRounding.ToEven); }
            set { distance = value; }
        }

        public double Feet
        {
            get { return Math.Round(distance * 3.28083989501312, 2, MidpointRounding.ToEven); }
            set { distance = value / 3.28083989501312; }
        }

        public string Format
        {
            get
            {
                switch (Common.DefinedUnits.Dimension)
                {
                    case WelnoVex.Flightsim.Enumerations.DimensionUnits.Feet:
                        // F and M are literal characters in a custom numeric format, so 30.48
                        // formats as "30.48F", a suffix the Xml setter parses back.
                        return "######0.0##F";

                    case WelnoVex.Flightsim.Enumerations.DimensionUnits.Meters:
                        return "######0.0##M";

                    default:
                        throw new Exception("Invalid Dimension Unit Specified");
                }
            }
        }

        public double Value
        {
            get
            {
                switch (Common.DefinedUnits.Dimension)
                {
                    case Enumerations.DimensionUnits.Feet:
                        return this.Feet;

                    case Enumerations.DimensionUnits.Meters:
                        return this.Meters;

                    default:
                        throw new Exception("Invalid Dimension Unit Specified");
                }
            }
            set
            {
                switch (Common.DefinedUnits.Dimension)
                {
                    case Enumerations.DimensionUnits.Feet:
                        this.Feet = value;
                        break;

                    case Enumerations.DimensionUnits.Meters:
                        this.Meters = value;
                        break;

                    default:
                        throw new Exception("Invalid Dimension Unit Specified");
                }
            }
        }
    }
}
