using System;
using System.Text;

namespace Flightsim.Tests
{
	/// <summary>
	/// The records of the sample BGL files. Airport TEST lies at 47.5 N, 8.5 E; every value the
	/// tests look for is written here.
	/// </summary>
	public static class BglSample
	{
		public const int Airport = 0x03, VorIls = 0x13, Ndb = 0x17, Marker = 0x18, Boundary = 0x20, Waypoint = 0x22,
			Geopol = 0x23, SceneryObject = 0x25, NameList = 0x27, Exclusion = 0x2E;
		public static readonly Guid LibraryGuid = new Guid("01234567-89ab-cdef-0123-456789abcdef");

		/// <summary>One file holding every item the decompile reads; the name list is its last record.</summary>
		public static BglFile Full()
		{
			return new BglFile()
				.Section(Airport, AirportRecord("TEST", 47.5, 8.5, Rec.Id(0x19).Text("Test Field").Done(),
					Runway(9, 27, "ITST", 47.5, 8.5, 90), Runway(18, 36, null, 47.5, 8.51, 180),
					Rec.Id(0x11).I8(9).I8(0x10).Pos(47.5, 8.49).Alt(400).F(90).Done(),
					Rec.Id(0x12).I16(6).I32(118100000).Text("TEST TOWER").Done(),
					TaxiPoints(47.5, 8.5),
					Rec.Id(0x3D).I16(1).I32(12 | 9 << 8 | 1 << 12).F(18).F(90).Zero(16).Pos(47.501, 8.501).Done(),
					Rec.Id(0x1D).I16(1).Text("A", 8).Done(),
					Rec.Id(0x1C).I16(1).I16(0).I16(1).I8(1 | 0x60).I8(0).I8(1).I8(4).F(20).I32(0).I32(0).Done(),
					Rec.Id(0x37).I8(4).I16(3).Pos(47.502, 8.5).Pos(47.502, 8.502).Pos(47.503, 8.501).Done(),
					Rec.Id(0x30).I8(4).I8(3).I16(0).I16(0).Done(),
					Rec.Id(0x24).I8(0).I8(9).I8(4).I8(0).I8(0).I8(0).I32(9 | Rec.Ident("RW09", false) << 5)
						.I32(Rec.RegionAirport("LS", "TEST")).F(600).F(90).F(1200).Done()))
				.Section(VorIls, Ils(), Rec.Id(0x13).I8(3).I8(0x11).Pos(47.6, 8.6).Alt(500).I32(114500000).F(200000).F(2)
					.I32(Rec.Ident("VTS", true)).I32(Rec.RegionAirport("LS", "")).B(Dme(47.6, 8.6))
					.B(Rec.Id(0x19).Text("TEST VOR").Done()).Done())
				.Section(Ndb, NdbRecord("TN", "TEST", 47.49), NdbRecord("NT", "", 47.3))
				.Section(Marker, Rec.Id(0x18).I8(64).I8(2).Pos(47.45, 8.4).Alt(420).I32(Rec.Ident("OM", true))
					.I16((int)Rec.Ident("LS", false)).I16(0).Done())
				.Section(Waypoint, WaypointRecord("WPT01", "TEST"), WaypointRecord("WPT02", ""))
				.Section(SceneryObject, new Rec().I16(11).I16(0).Pos(47.501, 8.501).Alt(0).I8(1).I8(0).I16(0).I16(0)
					.I16(0x4000).I16(2).I16(0).B(Guid.NewGuid().ToByteArray()).B(LibraryGuid.ToByteArray()).F(1.5).DoneShort())
				.Section(Exclusion, new Rec().I16(0x80).I16(20).Lon(8.4).Lat(47.6).Lon(8.6).Lat(47.4).Raw())
				.Indexed(Boundary, BoundaryRecord())
				.Indexed(Geopol, GeopolRecord(0x4000), GeopolRecord(0))
				.Section(NameList, Names());
		}

		/// <summary>
		/// A CLASS_C boundary from 304.8 m to 3048 m MSL: a start at 47.5 N 8.5 E and a circle of
		/// 5000 m.
		/// </summary>
		static byte[] BoundaryRecord()
		{
			return Rec.Id(0x20).I8(4).I8(0x11).Lon(8.4).Lat(47.4).Alt(304.8).Lon(8.6).Lat(47.6).Alt(3048)
				.I16(33).I32(28).I16(2).I8(1).I8(0).Pos(47.5, 8.5).I8(6).I8(1).I32(0).F(5000).Done();
		}

		/// <summary>A three-vertex geopol; typeBits go into bits 14-15 beside the vertex count.</summary>
		static byte[] GeopolRecord(int typeBits)
		{
			return Rec.Id(0x23).I16(3 | typeBits).Lon(8.4).Lat(47.4).Lon(8.6).Lat(47.6)
				.Pos(47.4, 8.4).Pos(47.6, 8.5).Pos(47.4, 8.6).Done();
		}

		/// <summary>Name list: one region, country, state, city and airport name, and one ICAO entry.</summary>
		static byte[] Names()
		{
			string[] names = { "EU", "Switzerland", "Zurich", "Testville", "Test Field" };
			Rec r = Rec.Id(0x27);
			for (int i = 0; i < 6; i++) r.I16(1);
			int pos = 42;
			foreach (string s in names) { r.I32(pos); pos += 5 + s.Length; }
			r.I32(pos);
			foreach (string s in names) r.I32(0).B(Encoding.ASCII.GetBytes(s)).I8(0);
			return r.I8(0).I8(0).I16(0).I16(0).I16(0).I32(Rec.Ident("TEST", true)).I32(0).I32(0).Done();
		}

		public static byte[] AirportRecord(string icao, double lat, double lon, params byte[][] subRecords)
		{
			Rec r = Rec.Id(0x3C).I8(2).I8(1).I8(1).I8(0).I8(0).I8(0).Pos(lat, lon).Alt(400)
				.Pos(lat + 0.001, lon).Alt(420).F(2).I32(Rec.Ident(icao, true)).I32(0).I32(0).I32(45875);
			foreach (byte[] s in subRecords) r.B(s);
			return r.Done();
		}

		/// <summary>Two taxiway points 0.001 degrees either side of the given point.</summary>
		public static byte[] TaxiPoints(double lat, double lon)
		{
			return Rec.Id(0x1A).I16(2).I8(1).I8(0).I16(0).Pos(lat - 0.001, lon - 0.001)
				.I8(2).I8(0).I16(0).Pos(lat + 0.001, lon + 0.001).Done();
		}

		static byte[] Runway(int primary, int secondary, string ils, double lat, double lon, double heading)
		{
			return Rec.Id(0x04).I16(4).I8(primary).I8(0).I8(secondary).I8(0)
				.I32(ils == null ? 0 : Rec.Ident(ils, false)).I32(0).Pos(lat, lon).Alt(400)
				.F(2000).F(45).F(heading).F(300).I16(0).I8(0).I8(0).Done();
		}

		static byte[] Dme(double lat, double lon)
		{
			return Rec.Id(0x16).I16(0).Pos(lat, lon).Alt(400).F(37040).Done();
		}

		/// <summary>ILS ITST with localizer, glide slope, DME and a name that names no runway.</summary>
		static byte[] Ils()
		{
			return Rec.Id(0x13).I8(4).I8(0x19).Pos(47.5, 8.48).Alt(400).I32(110300000).F(27780).F(2)
				.I32(Rec.Ident("ITST", true)).I32(Rec.RegionAirport("LS", "TEST"))
				.B(Rec.Id(0x14).I16(9).F(90).F(5).Done())
				.B(Rec.Id(0x15).I16(0).Pos(47.5, 8.49).Alt(400).F(18520).F(3).Done())
				.B(Dme(47.5, 8.49))
				.B(Rec.Id(0x19).Text("TEST ILS").Done()).Done();
		}

		public static byte[] NdbRecord(string ident, string airport, double lat)
		{
			return Rec.Id(0x17).I16(2).I32(350000).Pos(lat, 8.5).Alt(400).F(50000).F(2)
				.I32(Rec.Ident(ident, true)).I32(Rec.RegionAirport("LS", airport))
				.B(Rec.Id(0x19).Text("NDB " + ident).Done()).Done();
		}

		static byte[] WaypointRecord(string ident, string airport)
		{
			return Rec.Id(0x22).I8(1).I8(0).Pos(47.55, 8.55).F(2).I32(Rec.Ident(ident, true))
				.I32(Rec.RegionAirport("LS", airport)).Done();
		}

		/// <summary>
		/// A taxi sign group (FSX object 14) at the given point with one sign labelled A, heading
		/// 0x3000 of 65536 (67.5 degrees).
		/// </summary>
		public static byte[] TaxiSigns(double lat, double lon)
		{
			return new Rec().I16(14).I16(0).Pos(lat, lon).Alt(0).Zero(8).I16(2).I16(0).Zero(16).I32(1)
				.F(0).F(0).I16(0x3000).I8(2).I8(1).Text("A").DoneShort();
		}
	}
}
