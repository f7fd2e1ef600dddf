/*
 * Holds the process-wide display units as static fields that any code can read or change at any
 * time. FSLatitude.Value checks Coordinates on every get and set, so switching it changes how
 * latitude strings are parsed and formatted from then on.
 */
using System.Windows.Forms;

namespace WelnoVex.Flightsim.Common
{
    using Types;
    using Flightsim;    
    using General;
    using Enumerations;

    static public class DefinedUnits
    {
        /// <summary>
        /// These defaults hold until a caller assigns the matching property.
        /// </summary>
        private static DistanceUnits distance = DistanceUnits.Meters;
        private static AltitudeUnits altitude = AltitudeUnits.Meters;
        private static CoordinateUnits coordinates = CoordinateUnits.DDM;
        private static DimensionUnits dimension = DimensionUnits.Meters;

        public static DimensionUnits Dimension
        {
            get { return DefinedUnits.dimension; }
            set { DefinedUnits.dimension = value; }
        }
        public static DistanceUnits Distance
        {
            get { return DefinedUnits.distance; }
            set { DefinedUnits.distance = value; }
        }
        public static AltitudeUnits Altitude
        {
            get { return DefinedUnits.altitude; }
            set { DefinedUnits.altitude = value; }
        }
        public static CoordinateUnits Coordinates
        {
            get { return DefinedUnits.coordinates; }
            set { DefinedUnits.coordinates = value; }
        }
    }
}
