/*
 * Checks FSMath's spherical helpers against values worked out by hand: distance, initial bearing,
 * destination point, bearing wrap, signed turn angle, point in polygon, bounding box, box area and
 * metre offsets. Every test builds its points through P and shares no state with the others.
 * Several tests run results back through a second helper, so one mistake in either helper fails
 * the test.
 */
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using Xunit;

namespace Flightsim.Tests
{
    // FSMath. Expected values are worked out on a sphere by hand; distance tolerances
    // allow any earth radius from 6366.7 km (1' = 1 NM) to 6371 km.
    public class GeometryTests
    {
        /// <summary>
        /// Builds a point from decimal degrees, so the tests can give coordinates without
        /// degree/minute fields.
        /// </summary>
        static FSPoint P(double lat, double lon)
        {
            FSPoint p = new FSPoint();
            p.Latitude.Decimal = lat;
            p.Longitude.Decimal = lon;
            return p;
        }

        [Fact]
        public void KennedyToHeathrow()
        {
            FSPoint jfk = P(40.63972, -73.77889), lhr = P(51.4775, -0.46139);
            double d = FSMath.Distance(jfk, lhr);
            Assert.InRange(d, 5530000, 5545000);            // 5536-5539 km great circle
            Assert.Equal(51.344, FSMath.bearing(jfk, lhr), 0.01);
            // The return course is about 287.9 degrees, not the forward 51.3 plus 180, because the
            // course along a great circle changes as it goes.
            Assert.Equal(287.932, FSMath.bearing(lhr, jfk), 0.01);
            // Flying the computed distance along the initial bearing has to land on Heathrow
            // within 1e-4 degrees, so terminalCoords must undo Distance and bearing exactly.
            FSPoint end = FSMath.terminalCoords(jfk, d, FSMath.bearing(jfk, lhr));
            Assert.Equal(51.4775, end.Latitude.Decimal, 1e-4);
            Assert.Equal(-0.46139, end.Longitude.Decimal, 1e-4);
        }

        /// <summary>
        /// Bearings are measured clockwise from north in [0, 360); a course due west must come out
        /// as 270, not -90.
        /// </summary>
        [Theory]
        [InlineData(1, 0, 0)]
        [InlineData(0, 1, 90)]
        [InlineData(-1, 0, 180)]
        [InlineData(0, -1, 270)]
        public void BearingIsCompassCourse(double lat, double lon, double expected)
        {
            Assert.Equal(expected, FSMath.bearing(P(0, 0), P(lat, lon)), 1e-9);
        }

        [Fact]
        public void TerminalCoordsKeepsEastWestAndWrapsAntimeridian()
        {
            double oneDegree = FSMath.Distance(P(0, 0), P(0, 1));
            // One degree of longitude on the equator is about 111.1 to 111.2 km for the allowed
            // radii.
            Assert.InRange(oneDegree, 111100, 111200);
            FSPoint west = FSMath.terminalCoords(P(0, 0), oneDegree, 270);
            Assert.Equal(-1, west.Longitude.Decimal, 1e-6);
            Assert.Equal(0, west.Latitude.Decimal, 1e-6);
            // Going one degree east from 179.5 E crosses the antimeridian, so the result must wrap
            // to -179.5 rather than 180.5.
            FSPoint across = FSMath.terminalCoords(P(0, 179.5), oneDegree, 90);
            Assert.Equal(-179.5, across.Longitude.Decimal, 1e-6);
        }

        /// <summary>
        /// boxBearing adds or subtracts 360 once: -90 gives 270, 450 gives 90, and 45 stays the
        /// same.
        /// </summary>
        [Theory]
        [InlineData(-90, 270)]
        [InlineData(450, 90)]
        [InlineData(45, 45)]
        public void BoxBearingWrapsOnce(double bearing, double expected)
        {
            Assert.Equal(expected, FSMath.boxBearing(bearing));
        }

        [Fact]
        public void AngleBetweenVectorsIsSignedTurn()
        {
            // Seen from B, A lies east and C north: a quarter turn left in compass sense (0 - 90).
            FSPoint a = P(0, 1), b = P(0, 0), c = P(1, 0);
            Assert.Equal(-90, FSMath.angleBetweenVectors(a, b, c), 1e-9);
            Assert.Equal(90, FSMath.angleBetweenVectors(c, b, a), 1e-9);
            // A and the point at longitude -1 lie on opposite sides of B, so the turn is a half
            // turn; only its size is checked, not its sign.
            Assert.Equal(180, System.Math.Abs(FSMath.angleBetweenVectors(P(0, -1), b, a)), 1e-9);
        }

        [Fact]
        public void PointInsideClosedPolygon()
        {
            // The square is closed by repeating its first vertex at the end.
            FSPoint[] square = { P(0, 0), P(0, 1), P(1, 1), P(1, 0), P(0, 0) };
            Assert.True(FSMath.pointInsidePoly(P(0.5, 0.5), square));
            Assert.False(FSMath.pointInsidePoly(P(0.5, 2), square));
        }

        [Fact]
        public void BoundingBoxAndArea()
        {
            FSPoint[] poly = { P(0.2, 0), P(1, 0.5), P(0.6, 1), P(0, 0.3) };
            FSPoint topLeft = new FSPoint(), bottomRight = new FSPoint();
            // topLeft gets the largest latitude and smallest longitude, and bottomRight gets the
            // smallest latitude and largest longitude: 1/0 and 0/1 here.
            FSMath.polyBoundingBox(poly, ref topLeft, ref bottomRight);
            Assert.Equal(1, topLeft.Latitude.Decimal);
            Assert.Equal(0, topLeft.Longitude.Decimal);
            Assert.Equal(0, bottomRight.Latitude.Decimal);
            Assert.Equal(1, bottomRight.Longitude.Decimal);
            // One degree square on the equator: about 111.2 km by 111.2 km.
            Assert.InRange(FSMath.boxArea(topLeft, bottomRight), 1.233e10, 1.237e10);
        }

        [Fact]
        public void OffsetCoordsMovesNorthAndEast()
        {
            // 1000 m on the 40 007 km meridian and the 40 075 km equator circumferences.
            double lat = 0, lon = 0;
            // The first two arguments are the start; lat and lon receive the result. North: 1000 /
            // 40 007 000 * 360 = 0.0089984 degrees. East: 1000 / (40 075 000 * 0.5) * 360 =
            // 0.0179663 degrees.
            FSMath.OffsetCoords(60, 0, 1000, 1000, ref lat, ref lon);
            Assert.Equal(60.0089984, lat, 1e-6);
            Assert.Equal(0.0179663, lon, 1e-6);           // east span shrinks by cos 60
            FSMath.OffsetCoords(0, 10, 1000, 0, ref lat, ref lon);
            Assert.Equal(0, lat, 1e-9);
            Assert.Equal(10.0089832, lon, 1e-6);
            // A negative easting moves west: 10 - 0.0089832 = 9.9910168.
            FSMath.OffsetCoords(0, 10, -1000, 0, ref lat, ref lon);
            Assert.Equal(9.9910168, lon, 1e-6);
        }
    }
}
