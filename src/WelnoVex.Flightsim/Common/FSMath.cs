/*
 * Spherical navigation helpers for FSPoint positions in decimal degrees. bearing, terminalCoords
 * and Distance negate longitudes so west is positive while the trigonometry runs, and
 * terminalCoords negates back on output. pointInsidePoly adds up the flat signed angles from
 * angleBetweenVectors to test containment. polyBoundingBox fills two corner points that boxArea
 * can turn into square meters through two Distance calls. OffsetCoords shifts a position by
 * east/north meters and does not flip the longitude sign.
 */
using System;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Common
{
    public static class FSMath
    {
        /// <summary>
        /// Calculate the Bearing to the given end point
        /// </summary>
        public static double bearing(FSPoint startPoint, FSPoint endPoint)
        {
            double lat1 = FSConvert.DegreesToRadians(startPoint.Latitude.Decimal);
            // Negated so west is positive. Traced from (0,0) to (0, 10 E): lng1 - lng2 is +10
            // degrees, the atan2 gets a positive first term and a zero second term, and the result
            // is 90 degrees, due east.
            double lng1 = FSConvert.DegreesToRadians(startPoint.Longitude.Decimal) * -1;

            double lat2 = FSConvert.DegreesToRadians(endPoint.Latitude.Decimal);
            double lng2 = FSConvert.DegreesToRadians(endPoint.Longitude.Decimal) * -1;

            double course = Math.Atan2(Math.Sin(lng1 - lng2) * Math.Cos(lat2), Math.Cos(lat1) * Math.Sin(lat2) - Math.Sin(lat1) * Math.Cos(lat2) * Math.Cos(lng1 - lng2));

            double a, b;
            b = 2.0 * Math.PI;
            // Wraps the atan2 result from (-pi, pi] into [0, 2pi). For example, -pi/2 gives -pi/2
            // - 2pi * floor(-0.25) = 3pi/2, which is 270 degrees.
            a = course - b * Math.Floor(course / b);

            return FSConvert.RadiansToDegrees(a);
        }


        /// <summary>
        /// Returns a new point that lies distance meters from startPoint along bearing degrees.
        /// Only its Latitude and Longitude are set.
        /// </summary>
        public static FSPoint terminalCoords(FSPoint startPoint, double distance, double bearing)
        {
            double lat1 = FSConvert.DegreesToRadians(startPoint.Latitude.Decimal);
            double lng1 = FSConvert.DegreesToRadians(startPoint.Longitude.Decimal) * -1;

            double dRad = FSConvert.MetersToDrad(distance);
            double bRad = FSConvert.DegreesToRadians(bearing);

            double lat2 = Math.Asin(Math.Sin(lat1) * Math.Cos(dRad) + Math.Cos(lat1) * Math.Sin(dRad) * Math.Cos(bRad));
            double lng2 = Math.Atan2(Math.Sin(bRad) * Math.Sin(dRad) * Math.Cos(lat1), Math.Cos(dRad) - Math.Sin(lat1) * Math.Sin(lat2));
            double clng2, a, b;
            // Shifting by pi, reducing modulo 2pi and shifting back wraps the longitude into [-pi,
            // pi). For example, a difference of 3.5 gives a = 6.642, then 0.358 after the modulo,
            // then -2.783.
            a = lng1 - lng2 + Math.PI;
            b = 2.0 * Math.PI;
            clng2 = a - b * Math.Floor(a / b) - Math.PI;

            FSPoint point = new FSPoint();
            point.Latitude.Decimal = FSConvert.RadiansToDegrees(lat2);
            point.Longitude.Decimal = FSConvert.RadiansToDegrees(clng2) * -1;

            return point;
        }

        /// <summary>
        /// Corrects only one wrap, so inputs below -360 or above 720 stay out of range.
        /// </summary>
        public static double boxBearing(double bearing)
        {
            // For example, -30 becomes 330 and 400 becomes 40. Exactly 360 is not greater than
            // 360, so it stays 360.
            if (bearing < 0)
                bearing += 360;
            else if (bearing > 360)
                bearing -= 360;

            return bearing;
        }

        /// <summary>
        /// Calculates the angle between the three points using the dot product
        /// </summary>
        public static double angleBetweenVectors(FSPoint PointA, FSPoint pointB, FSPoint pointC)
        {
            double A_B_dY = PointA.Latitude.Decimal - pointB.Latitude.Decimal;
            double A_B_dX = PointA.Longitude.Decimal - pointB.Longitude.Decimal;
            double C_B_dY = pointC.Latitude.Decimal - pointB.Latitude.Decimal;
            double C_B_dX = pointC.Longitude.Decimal - pointB.Longitude.Decimal;

            // Gives the signed angle at pointB from B-to-A towards B-to-C, in (-180, 180], with
            // latitude as y and longitude as x on a flat plane. With A one degree north of B and C
            // one degree east, dot is 0 and cross is 1, so the result is 90.
            double dotProduct = A_B_dY * C_B_dY + A_B_dX * C_B_dX;
            double crossProduct = A_B_dY * C_B_dX - A_B_dX * C_B_dY;

            return FSConvert.RadiansToDegrees(Math.Atan2(crossProduct, dotProduct));
        }

        /// <summary>
        /// Specify a polygon with points arranged to get the angles anticlockwise
        /// </summary>
        public static bool pointInsidePoly(FSPoint testPoint, FSPoint[] polyPoints)
        {
            double angle = 0.0;

            FSPoint point1;
            FSPoint point2;

            // Pairs vertex i with i+1 up to Length - 2, with no pair from the last vertex back to
            // the first. A closed ring must therefore repeat its first point at the end, and fewer
            // than two points return false.
            for (int i = 0, count = polyPoints.Length - 1; i <= count - 1; i++)
            {
                point1 = polyPoints[i];
                point2 = polyPoints[i + 1];

                angle += angleBetweenVectors(point1, testPoint, point2);
            }

            // From an inside point the signed angles add up to about a full turn, and from an
            // outside point to about 0. Because the absolute value is taken, either turning
            // direction counts.
            return Math.Abs(angle) > 180.0;
        }

        public static void polyBoundingBox(FSPoint[] polyPoints, ref FSPoint topLeft, ref FSPoint bottomRight)
        {
            // Each extreme starts at the opposite limit. An empty array leaves topLeft at (-90,
            // 180) and bottomRight at (90, -180). Results are written into the points' existing
            // Latitude and Longitude objects.
            double topLat = -90;
            double botLat = 90;
            double maxLon = -180;
            double minLon = 180;

            for (int i = 0, count = polyPoints.Length - 1; i <= count; i++)
            {
                if (polyPoints[i].Latitude.Decimal > topLat)
                    topLat = polyPoints[i].Latitude.Decimal;
                if (polyPoints[i].Latitude.Decimal < botLat)
                    botLat = polyPoints[i].Latitude.Decimal;
                if (polyPoints[i].Longitude.Decimal > maxLon)
                    maxLon = polyPoints[i].Longitude.Decimal;
                if (polyPoints[i].Longitude.Decimal < minLon)
                    minLon = polyPoints[i].Longitude.Decimal;
            }
            topLeft.Latitude.Decimal = topLat;
            topLeft.Longitude.Decimal = minLon;

            bottomRight.Latitude.Decimal = botLat;
            bottomRight.Longitude.Decimal = maxLon;
        }

        public static double boxArea(FSPoint topLeft, FSPoint bottomRight)
        {
            // The top edge runs along the top latitude and the left edge along the minimum
            // longitude. Their lengths in meters multiply to square meters.
            FSPoint topRight = new FSPoint();
            topRight.Latitude.Decimal = topLeft.Latitude.Decimal;
            topRight.Longitude.Decimal = bottomRight.Longitude.Decimal;

            FSPoint bottomLeft = new FSPoint();
            bottomLeft.Latitude.Decimal = bottomRight.Latitude.Decimal;
            bottomLeft.Longitude.Decimal = topLeft.Longitude.Decimal;

            double dim1 = FSMath.Distance(topLeft, topRight); // The length of the top edge
            double dim2 = FSMath.Distance(topLeft, bottomLeft); // The length of the left edge

            return dim1 * dim2;


        }

        /// <summary>
        /// Calculates the distance in meters between two points on a spherical surface
        /// </summary>
        public static double Distance(FSPoint startPoint, FSPoint endPoint)
        {
            double lat1 = FSConvert.DegreesToRadians(startPoint.Latitude.Decimal);
            double lon1 = FSConvert.DegreesToRadians(startPoint.Longitude.Decimal) * -1;

            double lat2 = FSConvert.DegreesToRadians(endPoint.Latitude.Decimal);
            double lon2 = FSConvert.DegreesToRadians(endPoint.Longitude.Decimal) * -1;

            // Haversine form. The longitude negation cancels out inside the squared sine. Two
            // points one degree apart on a meridian give 0.01745, which DradtoMeters converts.
            double dist = 2.0 * Math.Asin(Math.Sqrt(Math.Pow(Math.Sin((lat1 - lat2) / 2), 2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Pow(Math.Sin((lon1 - lon2) / 2), 2)));

            return FSConvert.DradtoMeters(dist);
        }

        public static void OffsetCoords(double fLat, double fLon, double fX, double fY, ref double fEndLat, ref double fEndLon)
        {
            double clatCircum = 40007000;
            double equatorCircum = 40075000;
            double fDeltaLon;
            double fTargetLat;
            double fSOLInLat;
            double fCOLInLat;
            double fArg;
            double fDeltaLat;
            double fTargetLon;
            double fLonChange;

            double fwkLatr = FSConvert.DegreesToRadians(fLat);
            double fwkLonr = FSConvert.DegreesToRadians(fLon);

            // We first calculate the angular change to move the requested number of
            // meters north/east 
            fDeltaLon = (fX / equatorCircum) * 2 * Math.PI;
            // Angular changes as if the move ran along the equator (east) or a meridian (north),
            // each taken from its circumference.
            fDeltaLat = (fY / clatCircum) * 2 * Math.PI;

            if (fDeltaLon != 0)
            {
                fSOLInLat = Math.Sin(fwkLatr);
                fCOLInLat = Math.Cos(fwkLatr);

                if (fCOLInLat < 0.000001)
                {
                    fLonChange = 0;
                }
                else
                {
                    // Solves cos d = sin^2 lat + cos^2 lat cos dLon (the law of cosines for two
                    // points on one latitude) for dLon. A 1000 m move east is about 0.00898
                    // degrees at the equator and about 0.01797 degrees at 60 degrees. Within
                    // 0.000001 of a pole no change is applied, and an fArg outside [-1, 1] is
                    // clamped.
                    fArg = (Math.Cos(fDeltaLon) - (fSOLInLat * fSOLInLat)) / (fCOLInLat * fCOLInLat);

                    if (fArg > 1)
                        fLonChange = 0;
                    else if (fArg < -1)
                        fLonChange = Math.PI;
                    else if (fArg != 0)
                        fLonChange = Math.Acos(fArg);
                    else
                        fLonChange = 0;

                }
            }
            else
                fLonChange = 0;

            // We now have our Latitude in radians so add our radian change
            fTargetLat = fwkLatr + fDeltaLat;

            // and determine the direction for our Longitude           
            if (fDeltaLon > 0)
                fTargetLon = fwkLonr + fLonChange;
            else
                fTargetLon = fwkLonr - fLonChange;

            // Neither value is folded back into range after passing a pole or the antimeridian.
            fEndLat = FSConvert.RadiansToDegrees(fTargetLat);
            fEndLon = FSConvert.RadiansToDegrees(fTargetLon);

        }

    }

}
