/*
 * Tests for converting flight-sim coordinates, altitude, magnetic variation, idents and regions
 * between BGL integer encodings, decimal degrees, DDM text and XML strings. They also cover the
 * global DefinedUnits switches, which decide how the Value and Format properties read and write.
 * The tests that change the thread culture or DefinedUnits restore them in finally blocks, so
 * tests that run later still see DDM coordinates and metre altitude and dimensions.
 */
using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using Xunit;

namespace Flightsim.Tests
{
    // DefinedUnits is global: tests that read or switch it run alone, after the parallel ones.
    [CollectionDefinition("DefinedUnits", DisableParallelization = true)]
    public class DefinedUnitsCollection { }

    // BGL encodings per the BGL format: latitude 90 - raw * 180 / 2^29 (2^28 is the
    // equator), longitude raw * 360 / (3 * 2^28) - 180, altitude in millimetres.
    [Collection("DefinedUnits")]
    public class UnitsTests
    {
        [Fact]
        public void PointFromBglWrittenInDefaultUnits()
        {
            FSPoint p = new FSPoint();
            p.Latitude.Bgl = 0x0C000000;                  // 3/8 of 180 from the pole: 22.5 N
            p.Longitude.Bgl = 0x14000000;                 // 5/12 of 360 past 180 W: 30 W
            FSAltitude alt = new FSAltitude();
            alt.Bgl = 304800;                             // 1000 ft
            p.Altitude = alt;
            // With the default DDM units, 22.5 degrees is written as 22 degrees and 30 minutes,
            // with six decimal places on the minutes. Altitude reads in metres, 304800 mm being
            // 304.8 m, and its Format adds the M suffix.
            Assert.Equal("N22 30.000000", p.Latitude.Value);
            Assert.Equal("W030 00.000000", p.Longitude.Value);
            Assert.Equal(304.8, p.Altitude.Value);
            Assert.Equal("304.8M", p.Altitude.Value.ToString(p.Altitude.Format));
        }

        [Theory]
        [InlineData(0, 90.0)]
        [InlineData(0x10000000, 0.0)]
        [InlineData(0x14000000, -22.5)]
        [InlineData(0x20000000, -90.0)]
        public void BglLatitude(int raw, double expected)
        {
            FSLatitude lat = new FSLatitude();
            lat.Bgl = raw;
            // Worked example for 0x14000000 = 5 * 2^26: 5/8 of 180 is 112.5, and 90 - 112.5 gives
            // -22.5. The 1e-9 tolerance absorbs floating-point rounding in the division.
            Assert.Equal(expected, lat.Decimal, 1e-9);
        }

        [Theory]
        [InlineData(0, -180.0)]
        [InlineData(0x08000000, -120.0)]
        [InlineData(0x18000000, 0.0)]
        [InlineData(0x30000000, 180.0)]
        public void BglLongitude(int raw, double expected)
        {
            FSLongitude lon = new FSLongitude();
            lon.Bgl = raw;
            // Worked example for 0x08000000 = 2^27: it is 1/6 of 3 * 2^28, giving 60 degrees, and
            // 60 - 180 gives -120.
            Assert.Equal(expected, lon.Decimal, 1e-9);
        }

        [Fact]
        public void BglAltitudeAndMagVar()
        {
            FSAltitude alt = new FSAltitude();
            alt.Bgl = 304800;
            Assert.Equal(304.8, alt.Meters);
            Assert.Equal(1000, alt.Feet);
            alt.Meters = 12.3456;
            // 12.3456 m is 12345.6 mm, and the Bgl value keeps 12345, so the fraction is dropped
            // rather than rounded.
            Assert.Equal(12345, alt.Bgl);
            // An F suffix makes the XML text feet, and 1000 ft is stored as 304.8 m.
            alt.Xml = "1000F";
            Assert.Equal(304.8, alt.Meters);

            FSMagVar mv = new FSMagVar();
            mv.Bgl = 350;                                 // 10 degrees west
            Assert.Equal(-10, mv.Degrees, 1e-6);
            mv.Degrees = -10;
            // West variation round-trips as 360 plus the negative degrees, so -10 becomes 350.
            Assert.Equal(350f, mv.Bgl);
        }

        [Fact]
        public void DdmTextParsedAndWritten()
        {
            FSLatitude lat = new FSLatitude();
            lat.DDM = "S33 52.5";
            // Decimal is 33 + 52.5/60 = 33.875, and S makes it negative.
            Assert.Equal(-33.875, lat.Decimal, 1e-9);
            Assert.Equal("S33 52.500000", lat.DDM);
            // XML text accepts a lowercase ordinal and a trailing minute mark, giving 47 + 27/60 =
            // 47.45. Plain decimal degrees, as in the next case, are also accepted.
            lat.Xml = "n47 27.0'";
            Assert.Equal(47.45, lat.Decimal, 1e-9);
            lat.Xml = "-12.25";
            Assert.Equal(-12.25, lat.Decimal);

            FSLongitude lon = new FSLongitude();
            lon.Xml = "E151 12.6";
            Assert.Equal(151.21, lon.Decimal, 1e-9);
            lon.Decimal = -1.5;
            // The longitude degrees are zero-padded to three digits, and -1.5 becomes W, 1 degree
            // and 30 minutes.
            Assert.Equal("W001 30.000000", lon.DDM);
        }

        [Fact]
        public void DdmRoundTripsUnderACommaDecimalCulture()
        {
            System.Globalization.CultureInfo culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            try
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                FSLatitude lat = new FSLatitude();
                lat.Decimal = 47.45;
                // Under de-DE the comma is the decimal separator. Feeding the written DDM back
                // through the setter checks that the text parses back to the same value.
                lat.DDM = lat.DDM;
                Assert.Equal(47.45, lat.Decimal, 1e-9);
                FSLongitude lon = new FSLongitude();
                lon.Decimal = -1.5;
                lon.DDM = lon.DDM;
                Assert.Equal(-1.5, lon.Decimal, 1e-9);
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void DdmBadOrdinalOrNoSpaceThrows()
        {
            FSLatitude lat = new FSLatitude();
            // Assert.Throws requires the exact Exception type, not a derived one. A missing space
            // between degrees and minutes also throws.
            Assert.Contains("N or S", Assert.Throws<Exception>(() => lat.DDM = "E33 52.5").Message);
            Assert.Throws<Exception>(() => lat.DDM = "N3352.5");
            FSLongitude lon = new FSLongitude();
            Assert.Contains("E or W", Assert.Throws<Exception>(() => lon.DDM = "N151 12.6").Message);
            Assert.Throws<Exception>(() => lon.DDM = "E15112.6");
        }

        [Fact]
        public void IdentAndRegionPackedBase38()
        {
            // Digits are 2-11 and letters 12-37: KSEA = ((22*38+30)*38+16)*38+12, shifted by 5.
            FSIdent ident = new FSIdent(true);
            ident.ID = "KSEA";
            // The worked KSEA sum comes to 1251124. FSIdent(true) applies the 5-bit shift, while
            // FSIdent(false) below uses the unshifted value.
            Assert.Equal(1251124u << 5, ident.Bgl);
            FSIdent plain = new FSIdent(false);
            plain.Bgl = 12 * 38 * 38 + 3 * 38 + 13;
            // The digit 1 encodes as 3, so 12, 3, 13 decode to A, 1, B.
            Assert.Equal("A1B", plain.ID);
            FSRegion region = new FSRegion();
            region.ID = "EG";
            // Regions pack the same way without a shift: E = 16 and G = 18.
            Assert.Equal(16 * 38 + 18, region.Bgl);
            region.Bgl = 22;
            Assert.Equal("K", region.ID);
        }

        [Fact]
        public void UnitSwitchesInDefinedUnits()
        {
            try
            {
                // In Decimal mode, Value reads and writes plain signed decimal-degree text instead
                // of DDM.
                DefinedUnits.Coordinates = CoordinateUnits.Decimal;
                FSLatitude lat = new FSLatitude();
                lat.Value = "-22.5";
                Assert.Equal(-22.5, lat.Decimal);
                Assert.Equal("-22.5", lat.Value);
                FSLongitude lon = new FSLongitude();
                lon.Value = "30.25";
                Assert.Equal("30.25", lon.Value);

                DefinedUnits.Altitude = AltitudeUnits.Feet;
                FSAltitude alt = new FSAltitude();
                // With feet selected, Value is taken as feet and stored as metres, so 1000 ft
                // becomes 304.8 m.
                alt.Value = 1000;
                Assert.Equal(304.8, alt.Meters);
                Assert.EndsWith("F", alt.Format);

                DefinedUnits.Dimension = DimensionUnits.Feet;
                FSDimension dim = new FSDimension();
                dim.Xml = "2N";                           // 3704 m
                // 2 nautical miles is 3704 m, which is about 12152.23 ft. The value is shown to
                // two decimals.
                Assert.Equal(12152.23, dim.Value);
                Assert.EndsWith("F", dim.Format);
                DefinedUnits.Dimension = DimensionUnits.Meters;
                // The same object now reports metres, so Value is converted from the stored metres
                // at read time using the current unit.
                Assert.Equal(3704, dim.Value);
                dim.Xml = "10F";
                // 10 ft is 3.048 m, shown as 3.05.
                Assert.Equal(3.05, dim.Value);
                Assert.EndsWith("M", dim.Format);
            }
            finally
            {
                DefinedUnits.Coordinates = CoordinateUnits.DDM;
                DefinedUnits.Altitude = AltitudeUnits.Meters;
                DefinedUnits.Dimension = DimensionUnits.Meters;
            }
        }
    }
}
