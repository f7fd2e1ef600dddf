/*
 * Reports the running assembly's version. Every property get rereads it through reflection and
 * stores the last read in a shared static field.
 */
using System;
using System.Reflection;

namespace WelnoVex.Flightsim
{
    static public class FlightsimLibVersion
    {
        private static Version version = new System.Version();

        public static String Version
        {
            get
            {
                version = Assembly.GetExecutingAssembly().GetName().Version;
                // Major and minor are zero-padded to two digits but build is not, so version
                // 1.2.345 gives "01.02.345".
                return version.Major.ToString("00") + "." + version.Minor.ToString("00") + "." + version.Build.ToString();
            }
        }
        public static int MajorVersion
        {
            get
            {
                version = Assembly.GetExecutingAssembly().GetName().Version;
                    return version.Major;
            }
                
        }
        public static int MinorVersion
        {
            get
            {
                version = Assembly.GetExecutingAssembly().GetName().Version;
                return version.Minor;
            }
        }

    }

}
