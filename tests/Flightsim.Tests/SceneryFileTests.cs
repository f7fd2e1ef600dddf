using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord;
using Xunit;

namespace Flightsim.Tests
{
	/// <summary>SceneryFile decompiling, saving, compiling, showing and editing items, run on files that BglFile writes; the XML follows DefinedUnits.</summary>
	[Collection("DefinedUnits")]
	public class SceneryFileTests : IDisposable
	{
		/// <summary>
		/// A fresh folder name for each instance; xUnit makes a new instance per test, so tests
		/// never share files.
		/// </summary>
		readonly string dir = Path.Combine(Path.GetTempPath(), "bgl-" + Guid.NewGuid().ToString("N"));

		public SceneryFileTests() { Directory.CreateDirectory(dir); }
		/// <summary>
		/// Deletes recursively, taking the BGL, XML and script files with it.
		/// </summary>
		public void Dispose() { Directory.Delete(dir, true); }

		/// <summary>
		/// Always the same file name, so a second Save in one test overwrites the first.
		/// </summary>
		string Save(BglFile file) { return file.Save(Path.Combine(dir, "sample.bgl")); }

		SceneryFile Decompiled(BglFile file)
		{
			SceneryFile sf = new SceneryFile(Save(file), FileType.XML);
			// Full reads every item; AirportScan reads only the name list, as the test below
			// shows.
			sf.Decompile(DecompileType.Full);
			return sf;
		}

		static XmlNode Node(XmlNode doc, string xpath)
		{
			XmlNode node = doc.SelectSingleNode(xpath);
			// Fails with the XPath in the message instead of a null reference further on.
			Assert.True(node != null, "missing " + xpath);
			return node;
		}

		static double Number(XmlNode doc, string xpath)
		{
			// Float attributes carry a unit letter such as the F in "1000.0F"; trimming it and
			// parsing with the invariant culture keeps the decimal point readable in any culture.
			return double.Parse(Node(doc, xpath).Value.TrimEnd('M', 'F'), CultureInfo.InvariantCulture);
		}

		[Fact]
		public void Bgl2XmlWritesEveryItemAndFiresItsEvents()
		{
			SceneryFile sf = new SceneryFile(Save(BglSample.Full()), FileType.XML);
			int progress = 0, completed = 0;
			List<string> events = new List<string>();
			sf.Progress += (s, e) => progress++;
			sf.ProgressCompleted += (s, e) => completed++;
			sf.LogEntry += (s, e) => events.Add(e.Message);
			string outfile = Path.Combine(dir, "out.xml");

			string log = sf.Bgl2Xml(outfile);

			Assert.Contains("Decompiler Output", log);
			Assert.DoesNotContain("Error", log);
			Assert.True(progress > 0);
			Assert.Equal(1, completed);
			Assert.Contains("TEST - Test Field Extracted", events);
			XmlDocument doc = new XmlDocument();
			doc.Load(outfile);
			const string apt = "/FSData/Airport[@ident='TEST']";
			// Four decimals, because coordinates come back from packed integers rather than exact
			// doubles.
			Assert.Equal(47.5, Number(doc, apt + "/@lat"), 4);
			Assert.Equal(8.5, Number(doc, apt + "/@lon"), 4);
			Assert.Equal("Switzerland", Node(doc, apt + "/@country").Value);
			Assert.Equal("Testville", Node(doc, apt + "/@city").Value);
			Assert.Equal(2, doc.SelectNodes(apt + "/Runway").Count);
			Assert.Equal(2000, Number(doc, apt + "/Runway[@number='09']/@length"), 1);
			Assert.Equal("ASPHALT", Node(doc, apt + "/Runway[@number='18']/@surface").Value);
			// The ILS ITST is a separate VorIls record; it ends up under runway 09 because that
			// runway names ITST, and 110300000 Hz reads back as 110.3.
			Assert.Equal(110.3, Number(doc, apt + "/Runway[@number='09']/Ils[@ident='ITST']/@frequency"), 3);
			Node(doc, apt + "/Runway[@number='09']/Ils/GlideSlope");
			Assert.Equal(37040, Number(doc, apt + "/Runway[@number='09']/Ils/Dme/@range"), 1);
			Assert.Equal("RUNWAY", Node(doc, apt + "/Start[@number='09']/@type").Value);
			Assert.Equal(118.1, Number(doc, apt + "/Com[@type='TOWER']/@frequency"), 3);
			Assert.Equal("TEST TOWER", Node(doc, apt + "/Com/@name").Value);
			Assert.Equal(2, doc.SelectNodes(apt + "/TaxiwayPoint").Count);
			Assert.Equal("HOLD_SHORT", Node(doc, apt + "/TaxiwayPoint[@index='1']/@type").Value);
			Assert.Equal("GATE_MEDIUM", Node(doc, apt + "/TaxiwayParking[@name='GATE_A']/@type").Value);
			Assert.Equal("A", Node(doc, apt + "/TaxiName[@index='0']/@name").Value);
			Assert.Equal(20, Number(doc, apt + "/TaxiwayPath[@start='0']/@width"), 1);
			Assert.Equal(3, doc.SelectNodes(apt + "/Aprons/Apron[@surface='ASPHALT']/Vertex").Count);
			// The approach record has no suffix, so the attribute has to be absent, not empty.
			Assert.Null(Node(doc, apt + "/Approach[@type='ILS'][@runway='09']").Attributes["suffix"]);
			// TN and WPT01 name airport TEST in their region/airport field and so sit under the
			// airport; NT and WPT02 have an empty airport and stay at the top level.
			Node(doc, apt + "/Ndb[@ident='TN']");
			Node(doc, apt + "/Waypoint[@waypointIdent='WPT01']");
			Node(doc, "/FSData/Vor[@ident='VTS'][@type='HIGH']/Dme");
			Assert.Equal(114.5, Number(doc, "/FSData/Vor/@frequency"), 3);
			Assert.Equal("NDB NT", Node(doc, "/FSData/Ndb[@ident='NT']/@name").Value);
			Assert.Equal("OUTER", Node(doc, "/FSData/Marker[@ident='OM']/@type").Value);
			Assert.Equal(47.55, Number(doc, "/FSData/Waypoint[@waypointIdent='WPT02']/@lat"), 4);
			// Guid.ToString gives no braces, so the test adds them to match the library object
			// name.
			Assert.Equal(1.5, Number(doc, "/FSData/SceneryObject/LibraryObject[@name='{" + BglSample.LibraryGuid + "}']/@scale"), 3);
			Assert.Equal(47.6, Number(doc, "/FSData/ExclusionRectangle/@latitudeMaximum"), 4);
			Assert.Equal("TRUE", Node(doc, "/FSData/ExclusionRectangle/@excludeLibraryObjects").Value.ToUpper());
			Assert.Equal(3048, Number(doc, "/FSData/Boundary[@type='CLASS_C']/BoundaryStart/@altitudeMaximum"), 1);
			Assert.Equal(5000, Number(doc, "/FSData/Boundary/Circle/@radius"), 1);
			// GeopolRecord(0x4000) sets the type bits and comes back as BOUNDARY; 0 comes back as
			// COASTLINE.
			Assert.Equal(3, doc.SelectNodes("/FSData/Geopol[@type='BOUNDARY']/Vertex").Count);
			Assert.Equal(3, doc.SelectNodes("/FSData/Geopol[@type='COASTLINE']/Vertex").Count);
		}

		[Fact]
		public void BoundaryAltitudesFollowTheAltitudeUnit()
		{
			string outfile = Path.Combine(dir, "out.xml");
			try
			{
				// Global setting; the finally block puts back metres so later tests in the
				// collection see the default.
				DefinedUnits.Altitude = AltitudeUnits.Feet;
				new SceneryFile(Save(BglSample.Full()), FileType.XML).Bgl2Xml(outfile);
			}
			finally
			{
				DefinedUnits.Altitude = AltitudeUnits.Meters;
			}
			XmlDocument doc = new XmlDocument();
			doc.Load(outfile);
			foreach (string element in new[] { "BoundaryStart", "Circle" })
			{
				// 304.8 m and 3048 m come out as 1000 and 10000 feet, with one decimal and the F
				// suffix.
				Assert.Equal("1000.0F", Node(doc, "/FSData/Boundary/" + element + "/@altitudeMinimum").Value);
				Assert.Equal("10000.0F", Node(doc, "/FSData/Boundary/" + element + "/@altitudeMaximum").Value);
			}
		}

		[Theory]
		[InlineData(0x19920202, "BGL ID")]
		[InlineData(0x19A20201, "BGL Version")]
		public void Bgl2XmlLogsAWrongHeaderAndParsesNothing(int magic, string message)
		{
			// Each magic differs from the default 0x19920201 in one digit, and the log says which
			// header check failed.
			BglFile file = BglSample.Full();
			file.Magic = magic;
			SceneryFile sf = new SceneryFile(Save(file), FileType.XML);

			string log = sf.Bgl2Xml(Path.Combine(dir, "out.xml"));

			Assert.Contains(message, log);
			Assert.Empty(sf.Items);
			// The output file is still written, but it holds no airport.
			Assert.DoesNotContain("<Airport", File.ReadAllText(Path.Combine(dir, "out.xml")));
		}

		[Fact]
		public void AirportScanFillsNameRecords()
		{
			SceneryFile sf = new SceneryFile(Save(BglSample.Full()), FileType.XML);

			// The scan fills one name record from the name list, with ICAO TEST from its ident
			// DWORD, and creates no items.
			sf.Decompile(DecompileType.AirportScan);

			WelnoVex.Flightsim.Types.FSNameRecord record = Assert.Single(sf.NameRecords);
			Assert.Equal(new[] { "TEST", "EU", "Switzerland", "Zurich", "Testville", "Test Field" },
				new[] { record.ICAO.ID, record.Region, record.Country, record.State, record.City, record.Airport });
			Assert.Empty(sf.Items);
		}

		[Fact]
		public void GetSingleAirportReturnsItsTreeAndThrowsForAnUnknownIdent()
		{
			SceneryFile sf = Decompiled(BglSample.Full());

			TreeNode tree = sf.GetSingleAirport("TEST");

			Assert.Equal("TEST - Test Field", tree.Text);
			List<string> children = tree.Nodes.Cast<TreeNode>().Select(n => n.Text).ToList();
			Assert.Contains("Runway 09", children);
			Assert.Contains("Runway 18", children);
			// An unknown ident throws a plain Exception, not a null result.
			Exception ex = Assert.Throws<Exception>(() => sf.GetSingleAirport("XXXX"));
			Assert.Equal("Airport XXXX not found!", ex.Message);
		}

		[Fact]
		public void SaveFSXMLWritesPathPlusNameAndRejectsOtherTypes()
		{
			SceneryFile sf = Decompiled(BglSample.Full());
			string source = sf.Code(FSVersion.FSX, FileType.XML);

			// The slash and ampersand in the name become underscores and .xml is added; the
			// directory is joined as given, so it needs its trailing slash.
			string saved = sf.SaveFSXML(source, dir + "/", "a/b&c", FileType.XML);

			Assert.Equal(dir + "/a_b_c.xml", saved);
			XmlDocument doc = new XmlDocument();
			doc.Load(saved);
			Node(doc, "/FSData/Airport[@ident='TEST']");
			// A file type outside the enum is rejected with an exception.
			Assert.Throws<Exception>(() => sf.SaveFSXML(source, dir + "/", "x", (FileType)99));
		}

		[Fact]
		public void CompileBglRunsTheCompilerOnTheSavedXml()
		{
			SceneryFile sf = Decompiled(BglSample.Full());
			// BglComp.exe is expected next to the test assembly.
			string compiler = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BglComp.exe");

			// CompileBgl saves the source as test.xml in the folder, then runs the compiler and
			// returns its output.
			string output = sf.CompileBgl(compiler, dir + "/", sf.Code(FSVersion.FSX, FileType.XML), "test");

			Assert.StartsWith("WelnoVex Scenery Design Engine Compiling", output);
			Assert.Contains("Parsing test.xml", output);
			Assert.Contains("Airport: 1", output);
			Assert.Contains("Ndb: 1", output);

			// A compiler that fills the error pipe before it closes its output still finishes.
			File.WriteAllText(Path.Combine(dir, "noisy.sh"), "head -c 200000 /dev/zero | tr '\\000' e >&2\necho compiled\n");
			// The script writes 200000 bytes to stderr, more than a usual 64 KiB pipe buffer,
			// before anything goes to stdout, so it only finishes if the error stream is drained
			// while the output stream is still open.
			string noisy = null;
			System.Threading.Thread run = new System.Threading.Thread(() => noisy = new BglCompiler().Compile("/bin/sh", Path.Combine(dir, "noisy.sh"))) { IsBackground = true };
			run.Start();
			// The run is on a background thread with a 30 second Join, so a deadlock fails the
			// test instead of hanging it.
			Assert.True(run.Join(TimeSpan.FromSeconds(30)), "the compiler run hangs");
			Assert.Contains("compiled", noisy);
			Assert.Contains(new string('e', 200000), noisy);
		}

		[Fact]
		public void DisplayTextGivesBglXmlAndSdeForms()
		{
			// Only NT is at the top level; TN sits under the airport.
			SceneryBase ndb = Assert.Single(Decompiled(BglSample.Full()).List(SceneryObjectType.Ndb));

			string bgl = ndb.DisplayText(PrintTextType.Bgl);
			string xml = ndb.DisplayText(PrintTextType.XML);
			string sde = ndb.DisplayText(PrintTextType.SDE);

			Assert.StartsWith("Name", bgl);
			Assert.Contains("frequency", bgl);
			// 350000, the NDB frequency, in little-endian bytes is 30 57 05 00, so the Bgl form
			// shows the raw field bytes.
			Assert.Contains("30 57 05 00", bgl);
			Assert.StartsWith("<Ndb", xml.TrimStart());
			Assert.Contains("ident=\"NT\"", xml);
			Assert.DoesNotContain("sdeName", xml);
			Assert.Contains("sdeInstance=\"" + ndb.InstanceID + "\"", sde);
			SceneryBase lights = new SceneryFile(Save(BglSample.Full()), FileType.XML).AddItem("Airport").AddItem("ApronEdgeLights");
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(lights.DisplayText(PrintTextType.SDE));
			Assert.Equal(lights.InstanceID, doc.DocumentElement.GetAttribute("sdeInstance"));
		}

		[Fact]
		public void ItemsAreAddedListedAndRemoved()
		{
			SceneryFile sf = new SceneryFile(Save(BglSample.Full()), FileType.XML);

			SceneryBase airport = sf.AddItem("Airport");
			SceneryBase runway = airport.AddItem("Runway");

			Assert.Same(airport, Assert.Single(sf.List(SceneryObjectType.Airport)));
			Assert.Same(runway, Assert.Single(airport.List("Runway")));
			Assert.Equal("Airport", sf.Tree.Nodes[0].Text);
			// Children returns a comma-separated list of the child types allowed for a simulator
			// version; ExtrusionBridge is listed for FSX only.
			Assert.Contains("ExtrusionBridge", sf.Children(FSVersion.FSX).Split(','));
			Assert.DoesNotContain("ExtrusionBridge", sf.Children(FSVersion.FS9).Split(','));
			Assert.Contains("Runway", airport.Children(FSVersion.FS9).Split(','));
			Assert.Equal("BiasVertex", sf.AddItem("WeatherTrigger").Children(FSVersion.FSX));
			// Showing the tree keeps a child whose type the tree order does not list.
			SceneryBase sign = sf.AddItem("TaxiwaySign");
			// Airport, WeatherTrigger and TaxiwaySign each make a top-level node.
			Assert.Equal(3, sf.Tree.Nodes.Count);
			Assert.Contains(sign, sf.Items);
			Assert.True(sf.RemoveItem(airport));
			Assert.Empty(sf.List(SceneryObjectType.Airport));
			// Removing an item a second time finds nothing and returns false.
			Assert.False(sf.RemoveItem(airport));
		}

		[Fact]
		public void VorSkipsItsConeVolumeAndKeepsItsFlags()
		{
			// The 0x17 sub-record holds two floats, 14 bytes with its header; the reader has to
			// skip it by its size to reach the name record after it.
			BglFile file = new BglFile().Section(BglSample.VorIls, Rec.Id(0x13).I8(3).I8(0x11).Pos(47.6, 8.6).Alt(500)
				.I32(114500000).F(200000).F(2).I32(Rec.Ident("VTS", true)).I32(Rec.RegionAirport("LS", ""))
				.B(Rec.Id(0x17).F(1).F(2).Done()).B(Rec.Id(0x19).Text("TEST VOR").Done()).Done());

			Vor vor = (Vor)Assert.Single(Decompiled(file).List(SceneryObjectType.Vor));

			Assert.Equal("TEST VOR", vor.VorName);
			// The 0x11 flag byte includes the Nav flag, and setting the property to false clears
			// it.
			Assert.True(vor.Nav);
			vor.Nav = false;
			Assert.False(vor.Nav);
		}

		[Fact]
		public void ADisposedFileNoLongerLogsByteArrayErrors()
		{
			SceneryFile sf = new SceneryFile(Save(BglSample.Full()), FileType.XML);
			int logged = 0;
			sf.LogEntry += (s, e) => logged++;
			sf.Dispose();

			// Reading 4 bytes from a 2-byte array is out of range, which would be logged, but a
			// disposed file gets no LogEntry.
			ByteArray.Get(new byte[2], 0, 4);

			Assert.Equal(0, logged);
		}

		[Fact]
		public void AirportTakesItsIlsTerminalWaypointsAndNdbs()
		{
			SceneryFile sf = Decompiled(BglSample.Full());
			Airport airport = (Airport)Assert.Single(sf.List(SceneryObjectType.Airport));
			List<Runway> runways = airport.List(SceneryObjectType.Runway).Cast<Runway>().ToList();

			Vor ils = (Vor)Assert.Single(runways.Single(r => r.PrimaryRunwayID == "09").List(SceneryObjectType.Ils));
			// ITST belongs to runway 09's primary end, and runway 18 gets no ILS.
			Assert.Equal("PRIMARY", ils.End);
			Assert.Empty(runways.Single(r => r.PrimaryRunwayID == "18").List(SceneryObjectType.Ils));
			Assert.Equal("VTS", ((Vor)Assert.Single(sf.List(SceneryObjectType.Vor))).Ident);
			// The ILS moves under its runway, so no ILS is left at the top level.
			Assert.Empty(sf.List(SceneryObjectType.Ils));
			Assert.Equal("TN", ((Ndb)Assert.Single(airport.List(SceneryObjectType.Ndb))).Ident);
			Assert.Equal("NT", ((Ndb)Assert.Single(sf.List(SceneryObjectType.Ndb))).Ident);
			Waypoint terminal = (Waypoint)Assert.Single(airport.List(SceneryObjectType.Waypoint));
			Assert.Equal("WPT01", terminal.WaypointIdent);
			Assert.Same(airport, terminal.Parent);
			Assert.Equal("WPT02", ((Waypoint)Assert.Single(sf.List(SceneryObjectType.Waypoint))).WaypointIdent);
		}

		[Fact]
		public void TaxiSignsGoToTheAirportWhoseTaxiwayBoxHoldsThem()
		{
			// Each airport's taxiway box spans 0.001 degrees either side of its point, so the sign
			// at 46.0005, 7.0005 is only inside BBBB's box.
			BglFile file = new BglFile()
				.Section(BglSample.Airport,
					BglSample.AirportRecord("AAAA", 47.5, 8.5, BglSample.TaxiPoints(47.5, 8.5)),
					BglSample.AirportRecord("BBBB", 46.0, 7.0, BglSample.TaxiPoints(46.0, 7.0)))
				.Section(BglSample.SceneryObject, BglSample.TaxiSigns(46.0005, 7.0005));

			SceneryFile sf = Decompiled(file);

			List<SceneryBase> airports = sf.List(SceneryObjectType.Airport);
			Assert.Empty(airports.Single(a => ((Airport)a).ICAO == "AAAA").List(SceneryObjectType.TaxiwaySigns));
			SceneryBase signs = Assert.Single(airports.Single(a => ((Airport)a).ICAO == "BBBB").List(SceneryObjectType.TaxiwaySigns));
			TaxiwaySign sign = (TaxiwaySign)Assert.Single(signs.Items);
			Assert.Equal("Taxiway Sign  A", sign.Name);
			// Heading 0x3000 of 65536 is 12288 / 65536 * 360 = 67.5 degrees.
			Assert.Equal(67.5, sign.Heading);
		}

		[Theory]
		[InlineData("sections", "Section count 40 not valid")]
		[InlineData("size", "Record at 92 with size 400 exceeds file length 146")]
		public void ABadFileIsLoggedAndNotParsed(string fault, string message)
		{
			BglFile file = new BglFile();
			byte[] ndb = BglSample.NdbRecord("NT", "", 47.3);
			// The header claims 40 sections but holds only one entry.
			if (fault == "sections") file.SectionCount = 40;
			else BitConverter.GetBytes(400).CopyTo(ndb, 2);
			file.Section(BglSample.Ndb, ndb);
			SceneryFile sf = new SceneryFile(Save(file), FileType.XML);

			string log = sf.Bgl2Xml(Path.Combine(dir, "out.xml"));

			Assert.Contains(message, log);
			Assert.Empty(sf.List(SceneryObjectType.Ndb));
		}
	}
}
