/*
 * Stores a distance in meters and converts it on the way in and out to the unit chosen by the
 * global DefinedUnits.Distance setting, which Format and Value read at each call. Changing that
 * setting changes what Value returns without touching the stored meters.
 */
using System;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Types
{
    /// <summary>
    /// Distance held internally in meters as a double, like FSDimension, but read and written in
    /// the unit of DefinedUnits.Distance.
    /// </summary>
    public struct FSDistance
    {
        private double distance;

        public float Bgl
        {
            // Write-only: a BGL float is widened to double and stored as meters unchanged.
            set { distance = value; }
        }

        public double Meters
        {
            // Rounds half to even on read only, e.g. 2.125 reads as 2.12, while the stored value
            // keeps full precision.
            get { return Math.Round(distance, 2, MidpointRounding.ToEven); }
            set { distance = value; }
        }

        public string Format
        {
            get
            {
                switch (Common.DefinedUnits.Distance)
                {
                    case Enumerations.DistanceUnits.Meters:
                        // The letter after the digits is copied literally, so 2.5 formats as 2.5M.
                        return "######0.0##M";

                    case Enumerations.DistanceUnits.Feet:
                        return "######0.0##F";

                    case Enumerations.DistanceUnits.NauticalMiles:
                        return "######0.0##N";

                    default:
                        throw new Exception("Invalid Distance Unit Specified");
                }
            }
        }

        public double Value
        {
            get
            {
                switch (Common.DefinedUnits.Distance)
                {
                    case Enumerations.DistanceUnits.Meters:
                        return this.Meters;

                    case Enumerations.DistanceUnits.Feet:
                        // E.g. 10 m gives 32.8083989... and rounds to 32.81 ft.
                        return Math.Round(distance * 3.28083989501312, 2, MidpointRounding.ToEven);

                    case Enumerations.DistanceUnits.NauticalMiles:
                        // Three decimals here, e.g. 1000 m is 0.53995... and reads as 0.54.
                        return Math.Round(distance / 1852d, 3, MidpointRounding.ToEven);

                    default:
                        throw new Exception("Invalid Distance Unit Specified");
                }
            }
            set
            {
                switch (Common.DefinedUnits.Distance)
                {
                    case Enumerations.DistanceUnits.Meters:
                        this.Meters = value;
                        break;

                    case Enumerations.DistanceUnits.Feet:
                        // Setters store without rounding, so a value set with more decimals reads
                        // back rounded, e.g. 10.123 ft reads as 10.12.
                        distance = value / 3.28083989501312;
                        break;

                    case Enumerations.DistanceUnits.NauticalMiles:
                        distance = value * 1852d;
                        break;

                    default:
                        throw new Exception("Invalid Distance Unit Specified");
                }
            }
        }
    }
}
