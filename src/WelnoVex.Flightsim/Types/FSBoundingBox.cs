/*
 * Holds four independent decimal-degree limits behind plain get and set properties. Nothing ties
 * them together, so a minimum above its maximum, or a value out of range, is stored as given.
 */
namespace WelnoVex.Flightsim.Types
{
    /// <summary>
    /// Latitude and longitude limits in decimal degrees.
    /// </summary>
    public class FSBoundingBox
    {
        private double latMin;
        private double latMax;
        private double lonMin;
        private double lonMax;

        public double LatMin
        {
            get { return latMin; }
            set { latMin = value; }
        }

        public double LatMax
        {
            get { return latMax; }
            set { latMax = value; }
        }

        public double LonMin
        {
            get { return lonMin; }
            set { lonMin = value; }
        }

        public double LonMax
        {
            get { return lonMax; }
            set { lonMax = value; }
        }
    }
}
