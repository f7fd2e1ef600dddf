/*
 * Named location holding latitude, longitude, altitude and magnetic-variation objects. Each one is
 * created with the point, so code such as FSMath can write through point.Latitude.Decimal on a new
 * FSPoint without assigning the member first.
 */
using System;
using System.ComponentModel;

namespace WelnoVex.Flightsim.Types
{
    [Serializable]
    [Category("Location")]
    [Description("Location of Object in FS Space")]
    public class FSPoint
    {
        private FSLatitude latitude = new FSLatitude();
        private FSLongitude longitude = new FSLongitude();
        private FSAltitude altitude = new FSAltitude();
        private FSMagVar magVar = new FSMagVar();
        private string name;

        public string Name
        {
            get { return name; }
            set { name = value; }
        }


        public FSLatitude Latitude
        {
            get { return latitude; }
            set { latitude = value; }
        }

        public FSLongitude Longitude
        {
            get { return longitude; }
            set { longitude = value; }
        }

        public FSAltitude Altitude
        {
            get { return altitude; }
            set { altitude = value; }
        }

        public FSMagVar MagVar
        {
            get { return magVar; }
            set { magVar = value; }
        }


        /// <summary>
        /// Return the name of the object
        /// </summary>
        public override string ToString()
        {
            // Returns null until Name is assigned.
            return name;
        }

    }
}
