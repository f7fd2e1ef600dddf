using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.IO;


using FSGeneric = WelnoVex.General;
using FSCommon = WelnoVex.Flightsim.Common;
using FSEnums = WelnoVex.Flightsim.Enumerations;
using FSTypes = WelnoVex.Flightsim.Types;

using SDEScenery =
WelnoVex.Flightsim.Scenery.SceneryObject;


namespace WelnoVex.Flightsim.Scenery.SceneryFile
{

	/// <summary>
	/// The per-type ArrayLists below are work lists that only live between parsing and loadItems;
	/// the inherited items collection holds the lasting result.
	/// </summary>
	public class SceneryFile : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase
	{
		/// <summary>
		/// Holds log text at levels 0 and 1 only, built by onLogEntry and returned by Bgl2Xml. It
		/// is never cleared, so later calls also return earlier text.
		/// </summary>
		private StringBuilder stringOutput = new StringBuilder();
		private DateTime currentDate = new DateTime();
		private BglFileHeader Header= new BglFileHeader();
		private ArrayList sectionPointers = new ArrayList();
		/// <summary>
		/// Each parsed name list replaces this list rather than adding to it, so only the last
		/// list's records remain. postProcessAirports reads them to fill in airport region,
		/// country, state and city.
		/// </summary>
		private List<FSTypes.FSNameRecord> nameRecords = new List<FSTypes.FSNameRecord>();
		private Version version = new Version();
		private SectionSelector sectionFlags = new SectionSelector();
		private List<SectionPointer> SectionPointers = new List<SectionPointer>();
        private bool verboseLog = true;
        private ArrayList excludes = new ArrayList();
        private ArrayList airports = new ArrayList();
        private ArrayList markers = new ArrayList();
        private ArrayList vors = new ArrayList();
        private ArrayList ndbs = new ArrayList();
        private ArrayList waypoints = new ArrayList();
        private ArrayList sceneryObjects = new ArrayList();
        private ArrayList bridges = new ArrayList();
        private ArrayList models = new ArrayList();
        private ArrayList boundaries = new ArrayList();
        private ArrayList geopols = new ArrayList();
        private ArrayList unknowns = new ArrayList();
        private ArrayList taxiwaySignGroups = new ArrayList();
        private ArrayList services = new ArrayList();
        private ArrayList addedAirportData = new ArrayList();
        private ArrayList nameLists = new ArrayList();
        private ArrayList signs = new ArrayList();
		/// <summary>
		/// Whole file contents, loaded only once a handled section is found; every record reader
		/// indexes into it by absolute file position.
		/// </summary>
		private byte[] rawData;
		private int entryOffset;
		private FSEnums.FSVersion compileVersion;
        private FileType fileType = new FileType();
        private string fsxBglFilepath;
		private bool canDecompile;
		private SDEScenery.SceneryObjectComparer.ComparisonType sortBy;
		private FileInfo fileInfo;

		public SceneryFile()
		{
			version = System.Reflection.Assembly.GetExecutingAssembly().GetName(false).Version;
		}

		public SceneryFile(string filename, FileType fileType)
		{



            version = System.Reflection.Assembly.GetExecutingAssembly().GetName(false).Version;

			System.Diagnostics.Trace.WriteLine("SceneryFile created");

            fileInfo = new FileInfo(filename);
			this.fileType = fileType;
			this.name = FSGeneric.Common.NthField(fileInfo.Name, ".", 1);
			type = FSEnums.SceneryObjectType.SceneryFile;
			compiler = FSCompiler.BGLComp;
			canCompile = true;
			isSortable = true;
			loadChildren();

			// The handler is registered on a static event, so it is removed again at dispose.
			FSCommon.ByteArray.RawDataError += new DecompileLogHandler(byteArray_Error);
		}

		[Browsable(false)]
		public List<FSTypes.FSNameRecord> NameRecords
		{
			get { return nameRecords; }
		}

		public string Filename
		{
			get { return fileInfo.Name; }
		}
		public string Folder
		{
			get {return fileInfo.DirectoryName;}
		}

		public FSEnums.FSVersion CompileVersion
		{
			get {return compileVersion;}
			set {compileVersion =  value;}
		}

        [Browsable(false)]
        public string FSXBglFilePath
        {
            get { return this.fsxBglFilepath; }
            set { fsxBglFilepath = value; }
        }

        [Browsable(false)]
        public string Version
		{
			// Major and minor are zero-padded to two digits and build is left as is, so version
			// 1.2.345 reads "01.02.345".
			get {return version.Major.ToString("00") + "." + version.Minor.ToString("00") + "." + version.Build.ToString();}
		}

		
		[Browsable(false)]
		public SectionSelector SectionFlags
		{ 
			get {return sectionFlags;}
			set { this.sectionFlags = value; }
		}

		[Category("Object")]
		public SDEScenery.SceneryObjectComparer.ComparisonType SortBy
		{
			get { return sortBy; }
		}



		public string Bgl2Xml(string outfile)
		{
			if (string.IsNullOrEmpty(outfile))
			{
				// With no path given, the file is written to the working directory and named after
				// the full file name, so "a.bgl" gives "a.bgl.xml".
				outfile = fileInfo.Name + ".xml";
			}

			Decompile(DecompileType.Full);

			FSCommon.XmlCode xmlCode;
			FSGeneric.XMLFormat xmlFormatter;

			buildXmlCode(out xmlFormatter, out xmlCode, Code(FSEnums.FSVersion.FSX, FileType.XML));

			TextWriter tw = new StreamWriter( outfile);
			tw.Write(xmlFormatter.Format(xmlCode.Output, 3));
			tw.Flush();
			tw.Close();
			
			return stringOutput.ToString();
		}

		/// <summary>
		/// Wraps source in an FSData root element that carries the version and schema attributes,
		/// preceded by a comment holding today's date. Both out values are created fresh here,
		/// which replaces whatever the caller passed in.
		/// </summary>
		private void buildXmlCode(out FSGeneric.XMLFormat formatter, out FSCommon.XmlCode xmlCode, string source)
		{
			formatter = new FSGeneric.XMLFormat();
			xmlCode = new FSCommon.XmlCode(true);

			xmlCode.Include(Environment.NewLine);
			xmlCode.Comment("Created by Scenery Design Engine (SDE) on " + DateTime.Today.ToShortDateString());
			xmlCode.Include(Environment.NewLine);
			xmlCode.OpenElement("FSData");
			xmlCode.Attribute("version", "9.0",  false);
			xmlCode.Attribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance", false);
			xmlCode.CloseAttribute("xsi:noNamespaceSchemaLocation", "bglcomp.xsd");

			//Include Source

			xmlCode.Include(source);

			xmlCode.CloseElement("FSData");
		}

		/// <summary>
		/// Fills the work lists and items from the file on disk; it needs a FileInfo, so only the
		/// filename constructor prepares an instance for it.
		/// </summary>
		public void Decompile(DecompileType decompileType)
		{

			try
			{
				onLogEntry(0, "Decompiling......");

				FileStream fs = File.OpenRead(fileInfo.FullName);

				// Reads the fixed 56-byte header: ID at byte 0, version at 2, header size at 4 and
				// section count at 20.
				int count = 56;

				byte[] Data = new byte[count];


				fs.Read(Data, 0, count);

				Header.bglID = BitConverter.ToInt16(Data, 0);
				// Each failed header check logs at level 0, closes the stream and returns without
				// throwing.
				if (Header.bglID != 0x201)
				{
					onLogEntry(0, string.Format("BGL ID {0} not correct", Header.bglID)); 
					fs.Close();
					return;
				}

				Header.bglVersion = BitConverter.ToInt16(Data, 2);
				if (Header.bglVersion != 0x1992)
				{
					onLogEntry(0, string.Format("BGL Version Not Correct {0}", Header.bglVersion));
					fs.Close();
					return;
				}

				Header.sizeOfHeader = BitConverter.ToInt32(Data, 4);
				if (Header.sizeOfHeader != 56)
				{
					onLogEntry(0, string.Format("Header is wrong Size {0}", Header.sizeOfHeader));
					fs.Close();
					return;
				}

                onLogEntry(0, "Decompiler Output..." + Environment.NewLine);

				Header.sectionCount = BitConverter.ToInt32(Data, 20);
				// Each section pointer takes 20 bytes after the header, so a 256-byte file allows
				// at most (256 - 56) / 20 = 10 sections. Negative counts are rejected too, which
				// keeps the buffer size below non-negative.
				if (Header.sectionCount < 0 || Header.sectionCount > (fs.Length - 56) / 20)
				{
					onLogEntry(0, string.Format("Section count {0} not valid", Header.sectionCount));
					fs.Close();
					return;
				}

				count = Header.sectionCount * 20;

				Data = new Byte[count];

				fs.Read(Data, 0, count);

				entryOffset = 0;

				// Each pointer entry has its type at +0, subsection count at +8, offset at +12 and
				// size at +16. entryOffset moves 20 bytes per entry, so the third entry starts at
				// byte 40 of the table.
				for (int i = 0; i < Header.sectionCount; i ++)
				{
					SectionPointer sectionPointer = new SectionPointer();

					sectionPointer.SectionType = (SceneryElementID) BitConverter.ToInt32(Data, entryOffset);
					sectionPointer.SectionID= BitConverter.ToInt32(Data, entryOffset);
					sectionPointer.subSectionCount = BitConverter.ToInt32(Data, entryOffset + 8);
					sectionPointer.sectionOffset = BitConverter.ToInt32(Data, entryOffset + 12);
					sectionPointer.sectionSize = BitConverter.ToInt32(Data, entryOffset + 16);
					SectionPointers.Add(sectionPointer);

					entryOffset = entryOffset + 20;
				}

				foreach (SectionPointer sectionPointer in SectionPointers)
				{
					if (!canDecompile)
					{
						switch (sectionPointer.SectionType)
						{
						

							case SceneryElementID.Airport:
							case SceneryElementID.Marker:
							case SceneryElementID.Ndb:
							case SceneryElementID.Vor_Ils:
							case SceneryElementID.AirportSummary:
							case SceneryElementID.Boundary:
							case SceneryElementID.Exclusion:
							case SceneryElementID.Geopol:
							case SceneryElementID.Landclass:
							case SceneryElementID.ModelData:
							case SceneryElementID.SceneryObject:
							case SceneryElementID.Waypoint:
								canDecompile = true;
								break;
							case SceneryElementID.ADEX:
							case SceneryElementID.FSXContentSize:
							case SceneryElementID.ScenarioProject:
								break;
						}
					}
				
					 
				}

				fs.Close();

				if (! canDecompile)
				{
					onLogEntry(0, "No Valid Sections Found");
					return;
				}

				// The file is read again in full so that records can be found by their absolute
				// offsets.
				rawData = File.ReadAllBytes(fileInfo.FullName);
                recordSize = rawData.Length - 1;

				switch (decompileType)
				{
					case DecompileType.Full:


						decompileFull();
						recordSize = rawData.Length;
						break;

					case DecompileType.AirportScan:
						decompileAirportScan();
						break;
				}
			}
			catch (Exception ex)
			{
				// Any exception during parsing, including an ArgumentOutOfRangeException from
				// getRecordData, is logged with its stack trace and not rethrown.
				onLogEntry(0, string.Format("=======Error Caught========\r\n{0}\r\n{1}\r\n==========\r\n\r\n",
					ex.Message, ex.StackTrace));
			}
		}

        public TreeNode GetSingleAirport(string targetIdent)
        {

            foreach (SDEScenery.SceneryBase item in this.items)
            {
                if (item is SDEScenery.Airport)
                {
                    SDEScenery.Airport airport = (SDEScenery.Airport)item;

		

                    if (airport.ICAO == targetIdent)
                    {
                        return airport.Tree;
                    }


                }
            }

            throw new Exception(string.Format("Airport {0} not found!", targetIdent));

        }



        /// <summary>
        /// Parses only name list sections, which fills nameRecords, and records every pointer. It
        /// builds no airports and never calls loadItems, so items stay unchanged.
        /// </summary>
        void decompileAirportScan()
        {
            for (int i = 0; i < Header.sectionCount; i++)
            {
                SectionPointer sectionPointer = SectionPointers[i];

                if (sectionPointer.SectionType == SceneryElementID.NameList)
                {
                    processGeneralSection(sectionPointer);
                }

                this.sectionPointers.Add(sectionPointer);
            }
        }

		/// <summary>
		/// Reports progress per section, sends each section to a reader, then post-processes and
		/// publishes the results into items.
		/// </summary>
		void decompileFull()
		{
			for (int i = 0; i < Header.sectionCount; i ++)
			{
                onProgressEvent(0, Header.sectionCount, i, "Sections");

				SectionPointer sectionPointer = this.SectionPointers[i];

				// Boundary and geopol sections carry an index of offset/size pairs after their
				// subsection headers, so they go to a separate reader.
				if (sectionPointer.SectionType  == SceneryElementID.Boundary 
					|| sectionPointer.SectionType == SceneryElementID.Geopol)
				{
					processBoundarySection(sectionPointer);
				}
				else
				{
					processGeneralSection(sectionPointer);
				}

				sectionPointers.Add(sectionPointer);
			}

			
			// Post-processing has to run before loadItems: it sets the OnAirport flags that
			// loadItems filters on, and the taxi sign pass needs the airports list before
			// loadItems clears it.
			postProcessAirports();
			postProcessTaxiSigns();

			loadItems();

            onProgressCompleted();
           
		}

        /// <summary>
        /// The order of the loops sets the order of items. Each work list except bridges is cleared after copying,
        /// so a second call adds nothing new from those lists. Vors, NDBs and waypoints attached to
        /// an airport are left out here because they are reached through their airport.
        /// </summary>
        public void loadItems()
        {
            foreach (SceneryObject.ExclusionRectangle item in excludes)
            {
                items.Add(item);
            }

            excludes.Clear();

            foreach (SceneryObject.Airport item in airports)
            {
                items.Add(item);
            }

            airports.Clear();

            foreach (SceneryObject.Marker item in markers)
            {
                items.Add(item);
            }

            markers.Clear();

            foreach (SceneryObject.Vor item in vors)
            {
                if (!item.OnAirport)
                {
                    items.Add(item);
                }
            }

            vors.Clear();

            foreach (SceneryObject.Ndb item in ndbs)
            {
                if (!item.OnAirport)
                {
                    items.Add(item);
                }
            }

            ndbs.Clear();

            foreach (SceneryObject.Waypoint item in waypoints)
            {
                if (!item.OnAirport)
                {
                    items.Add(item);
                }
            }

            waypoints.Clear();

            foreach (SceneryObject.SceneryObject item in sceneryObjects)
            {
                items.Add(item);
            }

            sceneryObjects.Clear();

            foreach (SDEScenery.ExtrusionBridge item in bridges)
            {
                items.Add(item);
            }

            foreach (SceneryObject.Model item in models)
            {
                items.Add(item);
            }

            models.Clear();

            foreach (SceneryObject.Boundary item in boundaries)
            {
                items.Add(item);
            }

            boundaries.Clear();

            foreach (SceneryObject.Geopol item in geopols)
            {
                items.Add(item);
            }

            geopols.Clear();

            foreach (SceneryObject.AirportRecord.TaxiwaySign item in signs)
            {
                items.Add(item);
            }

            signs.Clear();

        }

		void postProcessTaxiSigns()
		{
			int inc = 0;


			// Taxi sign groups are attached to airports here and are not moved into items by
			// loadItems.
			foreach (SceneryObject.AirportRecord.TaxiSignCollection taxiwaySignGroup in taxiwaySignGroups)
			{
				onProgressEvent(0, taxiwaySignGroups.Count, inc++, "TaxiSigns");

				// When there is exactly one airport, every group goes to it without any position
				// check.
				if (airports.Count == 1)
				{

					SceneryObject.Airport airport = (SceneryObject.Airport) airports[0];
					airport.Items.Add(taxiwaySignGroup);
				}
				else
				{
					// The absolute values of the reference position are tested against each
					// bounding box, so a latitude of -33.9 is tested as 33.9. A group may join
					// several airports or none, and with no airports at all every group is
					// dropped.
					double rlat = Math.Abs(taxiwaySignGroup.RefLatitude);
					double rlon = Math.Abs(taxiwaySignGroup.RefLongitude);


					foreach (SceneryObject.Airport airport in airports)
					{
						if (rlat <= airport.BoundingBox.LatMax)
						{
							if (rlat >= airport.BoundingBox.LatMin)
							{
								if (rlon <= airport.BoundingBox.LonMax)
								{
									if (rlon >= airport.BoundingBox.LonMin)
									{
										airport.Items.Add(taxiwaySignGroup);
									}
								}
							}
						}
					}
				}
			}

			
		}

		/// <summary>
		/// For each airport, copies name data onto it and then attaches ILS records, terminal
		/// waypoints and terminal NDBs taken from the shared work lists.
		/// </summary>
		void postProcessAirports()
		{
			int inc = 0;

		
			foreach (SceneryObject.Airport airport in airports)
			{

                onProgressEvent(0, airports.Count, inc++, "Airport Records");

				// Every name record with a matching ICAO is applied, so when several match, the
				// last one's values stay.
				foreach (FSTypes.FSNameRecord record in nameRecords)
				{
					if (airport.ICAO == record.ICAO.ID)
					{
						airport.Region = record.Region;
						airport.Country = record.Country;
						airport.State = record.State;
						airport.City = record.City;
					}
				}

				mergeILSRecords(airport);
				mergeTerminalWaypoints(airport);
				mergeTerminalNdbs(airport);
			}

			
		}


		/// <summary>
		/// Attaches every waypoint whose AirportIdent exactly equals this airport's ICAO and marks
		/// it OnAirport; a waypoint with no match stays a top-level item.
		/// </summary>
		void mergeTerminalWaypoints(SceneryObject.Airport airport)
		{
			foreach (SceneryObject.Waypoint waypoint in waypoints)
			{
				if (waypoint.AirportIdent == airport.ICAO)
				{
					waypoint.Comment = "Terminal Waypoint";
					waypoint.Parent = airport;
					airport.Items.Add(waypoint);
					waypoint.OnAirport = true;
				}
			}
		}


		/// <summary>
		/// An NDB with an empty Airport is never attached, even to an airport whose ICAO is empty.
		/// </summary>
		void mergeTerminalNdbs(SceneryObject.Airport airport)
		{

			foreach (SceneryObject.Ndb ndb in ndbs)
			{
				if (ndb.Airport != string.Empty)
				{
					if (ndb.Airport == airport.ICAO)
					{
						ndb.Comment = "Terminal Ndb";
						ndb.Parent = airport;
						airport.Items.Add(ndb);
						ndb.OnAirport = true;
					}
				}
			}

		}

		/// <summary>
		/// Compares every VOR/ILS record against both ends of every runway, either by ILS ident or
		/// by a key built from the ICAO and the runway ID.
		/// </summary>
		void mergeILSRecords(SceneryObject.Airport airport)
		{
			string id;

			foreach (SceneryObject.AirportRecord.Runway runway in airport.Runways)
			{

				foreach (SceneryObject.Vor vor in vors)
				{
					// The key joins the ICAO and the runway ID, so ICAO "XXXX" with primary ID
					// "09" gives "XXXX09", which is compared with the record's RunwayID.
					id = airport.ICAO + runway.PrimaryRunwayID;

					if (runway.PrimaryILSIdent == vor.Ident || vor.RunwayID == id)
					{
						vor.End = "PRIMARY";
						vor.Parent = runway;
						runway.AddILS(vor);
						vor.OnAirport = true;
					}

					id = airport.ICAO + runway.SecondaryRunwayID; 

					// A record that matches both ends is added twice and keeps End set to
					// SECONDARY, because the secondary check comes last.
					if (runway.SecondaryILSIdent == vor.Ident || vor.RunwayID == id)
					{
						vor.End = "SECONDARY";
						vor.Parent = runway;
						runway.AddILS(vor);
						vor.OnAirport = true;
					}
				}
                // Each runway moves from Runways into Items, and Runways is emptied after the
                // loop, so a second call on the same airport finds no runways to match.
                airport.Items.Add(runway);
			}

            airport.Runways.Clear();
			
		}

		/// <summary>
		/// Reads the index of 8-byte entries, a 4-byte offset then a 4-byte size, that follows the
		/// 16-byte subsection headers, and builds a boundary or geopol for each distinct offset if
		/// that kind is selected.
		/// </summary>
		void processBoundarySection(SectionPointer currentSection)
		{
			// With sectionOffset 1000, subSectionCount 2 and sectionSize 64, reading starts at
			// 1032 and stops at 1064, which visits four entries at 1032, 1040, 1048 and 1056.
			int pointer = currentSection.sectionOffset + currentSection.subSectionCount * 16;
			int sectionEnd = currentSection.sectionOffset + currentSection.sectionSize;

			List<int> processedSections = new List<int>();

			while (pointer < sectionEnd)
			{
				int offset = BitConverter.ToInt32(rawData, pointer);
				int size = BitConverter.ToInt32(rawData, pointer + 4);

				StringBuilder outbuild = new StringBuilder("."
											+ FSCommon.FSFormat.Pad(offset, -10, " "));

				outbuild.Append(FSCommon.FSFormat.Pad(size, -7, " "));
				outbuild.Append(" ... " + currentSection.SectionType.ToString());
                onLogEntry(1, outbuild.ToString());

				// An offset already read in this section is logged but not parsed again, so index
				// entries that share data yield a single object.
				if (!processedSections.Contains(offset))
				{
					processedSections.Add(offset);


					SDEScenery.SceneryBase boundaryBase = new
						SDEScenery.SceneryBase();

					switch (currentSection.SectionType)
					{
						case SceneryElementID.Boundary:
						{
							if (sectionFlags.Boundarys)
							{
								boundaryBase = ObjectFactory.New(FSEnums.SceneryObjectType.Boundary, "",
									getRecordData(offset, size),
									pointer + offset,
									this);

								boundaries.Add(boundaryBase);
							}
							break;
						}
						case SceneryElementID.Geopol:
						{
							if (sectionFlags.Geopols)
							{
								boundaryBase = ObjectFactory.New(FSEnums.SceneryObjectType.Geopol, "",
									getRecordData(offset, size),
									pointer + offset,
									this);

								geopols.Add(boundaryBase);
							}
							break;
						}
					}
				}

				pointer += 8;
			}
		}

		/// <summary>
		/// Walks the 16-byte subsection headers of one section: ID, record count, offset and size.
		/// It logs one line per subsection and hands each one to processSelectedSection.
		/// </summary>
		void processGeneralSection(SectionPointer currentSection)
		{
			int headerPos = currentSection.sectionOffset;
			int lastPos = headerPos;
			string gapMark = ".";


			for (int i = 0; i < currentSection.subSectionCount; i ++)
			{
				GeneralSectionHeader currentSubSection = new GeneralSectionHeader();


				currentSubSection.sectionID = BitConverter.ToInt32(rawData, headerPos);
				currentSubSection.recordCount = BitConverter.ToInt32(rawData, headerPos + 4);
				currentSubSection.sectionOffset = BitConverter.ToInt32(rawData, headerPos + 8);
				currentSubSection.sectionSize = BitConverter.ToInt32(rawData, headerPos + 12);



				// "X" marks a subsection that does not start where the previous one ended. With a
				// first subsection at 500 of size 100, lastPos becomes 600, so a next one at 620
				// is marked. The first subsection is always ".".
				if (lastPos != currentSubSection.sectionOffset && i > 0)
				{
					gapMark = "X";
				}
				else
				{
					gapMark = ".";
				}


				StringBuilder outbuild = new StringBuilder(gapMark
										  + FSCommon.FSFormat.Pad(currentSubSection.sectionOffset, -10, " "));
				outbuild.Append(FSCommon.FSFormat.Pad(currentSubSection.sectionSize, -7, " "));
				outbuild.Append(FSCommon.FSFormat.Pad(currentSubSection.recordCount, -4, " "));
				outbuild.Append(" ... " + currentSection.SectionType.ToString());
                onLogEntry(1, outbuild.ToString());

				lastPos = currentSubSection.sectionOffset + currentSubSection.sectionSize;


				headerPos = headerPos + 16;

				int recordPos = currentSubSection.sectionOffset;

				processSelectedSection(currentSection, currentSubSection, ref recordPos);

			
				// Each parsed subsection header is recorded on its section pointer.
				currentSection.mySections.Add(currentSubSection);
			}
		}

		/// <summary>
		/// Chooses the record reader for the section type; each reader returns the position just
		/// after what it consumed, which becomes the start of the next record in the subsection.
		/// </summary>
		void processSelectedSection(SectionPointer currentSection, GeneralSectionHeader currentSubSection, ref int recordPos)
		{
			switch (currentSection.SectionType)
			{
				case SceneryElementID.Airport:
					if (sectionFlags.Airports)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = processAirport(recordPos);
						}
					}
					break;
				case SceneryElementID.Vor_Ils:
				{
					// Selecting airports also loads VOR, NDB, marker, waypoint and name list
					// records, which postProcessAirports attaches to their airports.
					if (sectionFlags.Airports || sectionFlags.Vors)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = processVor(recordPos);
						}
					}
					break;
				}

				case SceneryElementID.Ndb:
					if (sectionFlags.Airports || sectionFlags.Ndbs)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = processNdb(recordPos);
						}
					}
					break;

				case SceneryElementID.Marker:
					if (sectionFlags.Airports || sectionFlags.Markers)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = processMarker(recordPos);
						}
					}

					break;
				case SceneryElementID.Waypoint:
					if (sectionFlags.Airports || sectionFlags.Waypoints)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = processWaypoint(recordPos);
						}
					}
					break;

				case SceneryElementID.SceneryObject:
					if (sectionFlags.SceneryObjects)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = this.processSceneryObject(recordPos);
						}
					}
					break;

				case SceneryElementID.NameList:
					if (sectionFlags.Airports || sectionFlags.NameLists)
					{
						// A name list is read once per subsection, whatever its record count.
						recordPos = this.processNamelist(recordPos);
					}
					break;

				case SceneryElementID.ModelData:

					if (sectionFlags.Models)
					{
						// Model data is handled as one block, and processModelData walks the
						// block's own index.
						recordPos = processModelData(currentSubSection, recordPos);
					}
					break;

				case SceneryElementID.Exclusion:
					if (sectionFlags.Exclusions)
					{
						for (int a = 0; a < currentSubSection.recordCount; a++)
						{
							recordPos = this.processExclude(recordPos);
						}
					}					
					break;
				// Index records are skipped at 12 bytes each without being parsed. Example: 5
				// records advance recordPos by 60.
				case SceneryElementID.VorIcaoIndex:
				{
					for (int a = 0; a < currentSubSection.recordCount; a++)
					{
						recordPos = recordPos + 12;
					}

				
					break;
				}
				case SceneryElementID.NdbIcaoIndex:
				{
					for (int a = 0; a < currentSubSection.recordCount; a++)
					{
						recordPos = recordPos + 12;
					}
				
					break;
				}
				// Waypoint ICAO index and airport summary subsections are passed over without
				// moving recordPos.
				case SceneryElementID.WaypointIcaoIndex:
				case SceneryElementID.AirportSummary:
					break;
				default:
					// An unhandled section type is reported through OnSceneryObjectError, and
					// parsing goes on with the next subsection.
					this.OnSceneryObjectError("**Unknown Type Found " + currentSection.SectionType.ToString(), null);
					break;
			}
		}


		/// <summary>
		/// Reads 24-byte index entries: a 16-byte GUID, a 4-byte offset relative to the subsection
		/// start, and a 4-byte size. Each entry becomes a Model built from the bytes it points to.
		/// </summary>
		int processModelData(GeneralSectionHeader currentSubSection, int subsectionStart) 
		{
			int toadd = currentSubSection.sectionSize;

			int block = subsectionStart;

			for (int a = 0; a < currentSubSection.recordCount; a++)
			{

				Guid modelGuid = new System.Guid(getRecordData(block, 16));
				// With the subsection at 2000 and a stored offset of 48, the model data is read
				// from 2048.
				int pos = BitConverter.ToInt32(rawData, block + 16) + subsectionStart;
				int size = BitConverter.ToInt32(rawData, block + 20);
				SDEScenery.Model model = new SDEScenery.Model("", 
					getRecordData(pos, size), offset + pos, this);

				model.Guid = modelGuid;
				onLogEntry(2, model.Name + " Extracted");

				models.Add(model);
				block = block + 24;
			}
						
			// Returns the subsection's end, start plus sectionSize, whatever number of entries was
			// read.
			subsectionStart = subsectionStart + toadd;

			return subsectionStart;
		}

		/// <summary>
		/// Navaid-style records start with a 2-byte type and a 4-byte size at +2; the whole sized
		/// record goes to the factory, and reading moves on by that size.
		/// </summary>
		int processVor(
						int pointer
						)
		{
			short recordType = BitConverter.ToInt16(rawData, pointer);
			int recordSize = BitConverter.ToInt32(rawData, pointer + 2);
			
			SDEScenery.SceneryBase vor = ObjectFactory.New(FSEnums.SceneryObjectType.Vor, "", getRecordData(pointer, recordSize), 
											offset + pointer,
											this);

			vors.Add(vor);
			
			onLogEntry(2, vor.Name + " Extracted");
			// A record at 4000 with size 60 puts the next record at 4060.
			pointer += recordSize;

			return pointer;
		}


		/// <summary>
		/// Exclusion records are a fixed 20 bytes, and no size field is read for them.
		/// </summary>
		int processExclude(
							int pointer
							)
		{

			SDEScenery.SceneryBase exclude = ObjectFactory.New(FSEnums.SceneryObjectType.ExclusionRectangle,
				"", getRecordData(pointer, 20), 
				offset + pointer,
				this);

			excludes.Add(exclude);

			onLogEntry(2, exclude.Name + " Extracted");
			pointer = pointer + 20;

			return pointer;
		}

		int processAirport(
							int pointer
						    )
		{
			short recordType = BitConverter.ToInt16(rawData, pointer);
			int recordSize = BitConverter.ToInt32(rawData, pointer + 2);

			SDEScenery.SceneryBase airport = ObjectFactory.New(FSEnums.SceneryObjectType.Airport,
														"", 
														getRecordData(pointer, recordSize),
														offset + pointer,
														this);

			airports.Add(airport);

			onLogEntry(2, airport.Name + " Extracted");
			pointer += recordSize;

			return pointer;

		}

		int processMarker(
							int pointer
						  )
		{
			short recordType = BitConverter.ToInt16(rawData, pointer);
			int recordSize = BitConverter.ToInt32(rawData, pointer + 2);
	
			SDEScenery.SceneryBase marker = ObjectFactory.New(FSEnums.SceneryObjectType.Marker,
				"", getRecordData(pointer, recordSize),
				offset + pointer,
				this);
		
			markers.Add(marker);

			onLogEntry(2, marker.Name + " Extracted");
			pointer += recordSize;

			return pointer;

		}

		/// <summary>
		/// Reads a scenery object whose header has a 16-bit type and a 16-bit size, unlike the
		/// 32-bit size of navaid records, and returns the position after everything consumed.
		/// </summary>
		int processSceneryObject(int pointer)
		{
			int objType = BitConverter.ToInt16(rawData, pointer);
			int objectSize = BitConverter.ToInt16(rawData, pointer + 2);

			// Types 14 and 5 are read as taxi sign groups and type 18 as a bridge; every other
			// type becomes a generic scenery object.
			if (objType == 14 || objType ==  5)
			{
				pointer = processTaxiSigns(pointer, objType, objectSize);
			}
			else
			{
				if (objType == 18)
				{
					SDEScenery.SceneryBase bridge = ObjectFactory.New(FSEnums.SceneryObjectType.ExtrusionBridge, "", 
						getRecordData(pointer, objectSize), offset + pointer,
						this);

					// Bridges go straight into items rather than into a work list, so they are
					// present in items before loadItems runs.
					this.items.Add(bridge);

					pointer = pointer + objectSize;

					return pointer;
				}
				// When the next record's type is 0x1000 or 0x1002, it and an optional following
				// 0x1001 or 0x1003 record are folded into this object's data.
				int pos = pointer + objectSize;

				if (pos < rawData.Length)
				{
					int objType2 = BitConverter.ToInt16(rawData, pos);

					if (objType2 == 0x1000 || objType2 == 0x1002)
					{
						pos = pos + 4;
						int size1 = BitConverter.ToInt16(rawData, pos + 2);
						pos = pos + size1;

						int objType3 = BitConverter.ToInt16(rawData, pos);
						int size2 = 0;

						if (objType3 == 0x1001 || objType3 == 0x1003)
						{
							size2 = BitConverter.ToInt16(rawData, pos + 2);
							pos = pos + size2;
						}

						// Example: an object at 100 of size 40 puts pos at 140. With type 0x1000
						// there, pos becomes 144 and size1 is read at 146, say 20, so pos becomes
						// 164. With type 0x1001 there and size2 12, the object grows to 40 + 4 +
						// 20 + 12 = 76 bytes.
						objectSize = objectSize + 4 + size1 + size2;
					}
				}

				SDEScenery.SceneryObject sceneryObject = new
					WelnoVex.Flightsim.Scenery.SceneryObject.SceneryObject("",
															objType,
															getRecordData(pointer, objectSize),
															offset + pointer,
															this);

				sceneryObjects.Add(sceneryObject);

				onLogEntry(2, sceneryObject.Name + " Extracted");

				pointer = pointer + objectSize;
			}

			return pointer;
		}


		/// <summary>
		/// Groups wait in taxiwaySignGroups until postProcessTaxiSigns attaches them to airports;
		/// the position passed is the raw file position.
		/// </summary>
		int processTaxiSigns(
			int pointer,
			int objectType,
			int recordSize)
		{

			byte[] data = getRecordData(pointer, recordSize);

			SceneryObject.AirportRecord.TaxiSignCollection taxiSignCollection = new WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord.TaxiSignCollection(
				"",
				data,
				pointer,
				this);

			taxiwaySignGroups.Add(taxiSignCollection);
			
			onLogEntry(2, "Taxi Signs Extracted");
			
			pointer = pointer + recordSize;

			return pointer;
		}




		int processUnknown(int pointer, int type)
		{


			try
			{
                recordSize = BitConverter.ToInt32(rawData, pointer + 2);
				
				SDEScenery.SceneryBase unknown = ObjectFactory.New(FSEnums.SceneryObjectType.Unknown,
					"Scenery File" + type.ToString(),
					FSCommon.ByteArray.Empty,
					offset + pointer,
					this);
				
				if (recordSize >  6)
				{
					unknown.Decompile(
						getRecordData(pointer, recordSize));
				}


				
				unknowns.Add(unknown);
				
				pointer = pointer + recordSize;

				onLogEntry(2, "Unknown Object Extracted");

				return pointer;
			}
			catch
			{
				return pointer;
			}

		}

		int processNamelist(
							int pointer
							)
		{
			short recordType = BitConverter.ToInt16(rawData, pointer);
            // The name list receives every byte from here to the end of the file. It reports how
            // far it read through ReturnPointer, which sets the returned position.
            recordSize = rawData.Length - pointer;

			SDEScenery.NameList nameList = new SDEScenery.NameList("",
				getRecordData(pointer, recordSize));

			nameLists.Add(nameList);

			nameRecords = nameList.NameRecords;

			foreach (FSTypes.FSNameRecord record in nameRecords)
			{
				// Each record keeps a reference to this file's FileInfo.
				record.FileData = this.fileInfo;
			}

			onLogEntry(2, "Name List Extracted");

			return pointer + nameList.ReturnPointer;

		}

		int processWaypoint(
			int pointer
			)
		{
			short recordType = BitConverter.ToInt16(rawData, pointer);
			int recordSize = BitConverter.ToInt32(rawData, pointer + 2);

			SDEScenery.SceneryBase waypoint = ObjectFactory.New(FSEnums.SceneryObjectType.Waypoint, "", 
				getRecordData(pointer, recordSize),
				offset + pointer,
				this);

			waypoints.Add(waypoint);
		

			onLogEntry(2, waypoint.Name + " Extracted");

			pointer = pointer + recordSize;

			return pointer;
		}

		int processNdb(
						int pointer
						)
		{
			short recordType = BitConverter.ToInt16(rawData, pointer);
			int recordSize = BitConverter.ToInt32(rawData, pointer + 2);

			SDEScenery.SceneryBase ndb = ObjectFactory.New(FSEnums.SceneryObjectType.Ndb, "", 
				getRecordData(pointer, recordSize),
				offset + pointer,
				this);

			ndbs.Add(ndb);
			
			onLogEntry(2, ndb.Name + " Extracted");

			pointer = pointer + recordSize;

			return pointer;
		}

		/// <summary>
		/// Copies size bytes starting at position out of rawData, after checking the range.
		/// </summary>
		private byte[] getRecordData(int position, int size)
		{
			// The check compares position with Length - size instead of adding position + size,
			// which cannot overflow. With a length of 1000, position 990 and size 20 fail because
			// 990 > 980.
			if (position < 0 || size < 0 || position > rawData.Length - size)
			{
				throw new ArgumentOutOfRangeException("size",
					string.Format("Record at {0} with size {1} exceeds file length {2}", position, size, rawData.Length));
			}

			return FSCommon.ByteArray.Get(rawData, position, size);
		}



        /// <summary>
        /// Generates each top-level item's code and sorts it into buckets by type, then joins the
        /// buckets in a fixed order. Objects attached to airports reach the output through their
        /// airport's own code.
        /// </summary>
        public override string Code(FSEnums.FSVersion compileVersion, FileType fileType)
        {


            FSCommon.XmlCode boundaries = new FSCommon.XmlCode(false);
            FSCommon.XmlCode airports = new FSCommon.XmlCode(false);
            FSCommon.XmlCode vors = new FSCommon.XmlCode(false);
            FSCommon.XmlCode ndbs = new FSCommon.XmlCode(false);
            FSCommon.XmlCode markers = new FSCommon.XmlCode(false);
            FSCommon.XmlCode waypoints = new FSCommon.XmlCode(false);
            FSCommon.XmlCode geopols = new FSCommon.XmlCode(false);
            FSCommon.XmlCode bridges = new FSCommon.XmlCode(false);
            FSCommon.XmlCode exclusions = new FSCommon.XmlCode(false);
            FSCommon.XmlCode models = new FSCommon.XmlCode(false);
            FSCommon.XmlCode timeZones = new FSCommon.XmlCode(false);
            FSCommon.XmlCode sceneryObjects = new FSCommon.XmlCode(false);


            foreach (SDEScenery.SceneryBase sceneryObject in items)
            {
                string code = sceneryObject.Code(compileVersion, fileType);
                // ExtrusionBridge and the other placed-object types share the sceneryObjects
                // bucket; any type not listed throws and stops generation.
                switch (sceneryObject.Type)
                {
                    case FSEnums.SceneryObjectType.Airport:
                        airports.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Vor:
                        vors.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Ndb:
                        ndbs.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Marker:
                        markers.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Boundary:
                        boundaries.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Waypoint:
                        waypoints.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Geopol:
                        geopols.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.ExclusionRectangle:
                        exclusions.Include(code);
                        break;

                    case FSEnums.SceneryObjectType.ModelData:
                        models.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.TimeZone:
                        timeZones.Include(code);
                        break;
                    case FSEnums.SceneryObjectType.Beacon:
                    case FSEnums.SceneryObjectType.Effect:
                    case FSEnums.SceneryObjectType.ExtrusionBridge:
                    case FSEnums.SceneryObjectType.GenericBuilding:
                    case FSEnums.SceneryObjectType.LibraryObject:
                    case FSEnums.SceneryObjectType.Trigger:
                    case FSEnums.SceneryObjectType.Windsock:
                    case FSEnums.SceneryObjectType.TaxiwaySign:
                    case FSEnums.SceneryObjectType.SceneryObject:
                        sceneryObjects.Include(code);
                        break;
                    default:
                        throw new Exception(string.Format("Unexpected Type {0} found in Scenery Compile", sceneryObject.Type));
                }
            }

            FSCommon.XmlCode source = new FSCommon.XmlCode(false);

            // Output order is exclusions, scenery objects, models, time zones, airports, bridges,
            // markers, waypoints, VORs, NDBs, boundaries, then geopols, regardless of the order of
            // items.
            source.Include(exclusions.Output);
            source.Include(sceneryObjects.Output);
            source.Include(models.Output);
            source.Include(timeZones.Output);

            source.Include(airports.Output);
            source.Include(bridges.Output);

            source.Include(markers.Output);
            source.Include(waypoints.Output);
            source.Include(vors.Output);
            source.Include(ndbs.Output);
            source.Include(boundaries.Output);
            source.Include(geopols.Output);

            return source.Output;
        }
        /// <summary>
        /// Writes source as an XML file through SaveFSXML and returns the compiler's result string
        /// for that file.
        /// </summary>
        public string CompileBgl(string compilerPath, string path, string source, string name)
        {
            string inputFile = this.SaveFSXML(source, path, name, FileType.XML);
            FSCommon.BglCompiler compiler = new FSCommon.BglCompiler();
            return compiler.Compile(compilerPath, inputFile);
        }

        /// <summary>
        /// Wraps source in the FSData document and writes it, returning the path it wrote.
        /// </summary>
        public string SaveFSXML(string source, string path, string name, FileType fileType)
		{


			this.currentDate = DateTime.Today;

            // Backslash, slash and ampersand become underscores. path and name are joined
            // directly, so path needs its own trailing separator: "out\" with "a/b" gives
            // "out\a_b.xml".
            name = name.Replace(@"\", @"_");
            name = name.Replace('/', '_');
            name = name.Replace('&', '_');
			

			FSGeneric.XMLFormat xmlFormatter = new FSGeneric.XMLFormat();
			FSCommon.XmlCode xmlCode = new FSCommon.XmlCode(true);

			

			buildXmlCode(out xmlFormatter, out xmlCode, source);

			string outfile = string.Empty;


			switch (fileType)
			{
				case FileType.XML:
					const string xml = ".xml";
					

					outfile = path + name + xml;

					TextWriter tw = new StreamWriter( outfile);
					tw.Write(xmlFormatter.Format(xmlCode.Output, 3));
					tw.Flush();
					tw.Close();
					// After writing, control passes into the SDE case to return the path.
					// FileType.SDE alone returns an empty string without writing, and any other
					// type throws.
					goto case FileType.SDE;

				default:
					throw new Exception("Attempt to save invalid file type");

				case FileType.SDE:
					return outfile;
			}
		}



		public override void OnSceneryObjectError(string message, Exception ex)
		{
			base.OnSceneryObjectError (message, ex);
		}

		/// <summary>
		/// Level 0 carries status and errors, level 1 carries one line per section or subsection,
		/// and level 2 carries one line per record. Only levels 0 and 1 are kept in stringOutput,
		/// while every level is raised through LogEntry.
		/// </summary>
		private void onLogEntry(int level, string message)
        {
            if (level <= 1)
            {
                stringOutput.Append(message + Environment.NewLine);
            }

            LogEventArgs e = new LogEventArgs();

            e.Level = level;
            e.Message = message;


            if (LogEntry != null)
            {
                LogEntry(this, e);
            }
        }

		/// <summary>
		/// Handles the static ByteArray error event subscribed in the constructor, so every
		/// SceneryFile still subscribed receives each error.
		/// </summary>
		private void byteArray_Error(string error)
		{
			this.onLogEntry(0, Environment.NewLine + error + Environment.NewLine);
		}
        void onProgressEvent(int minimum, int maximum, int value, string status)
		{
			ProgressEventArgs e = new ProgressEventArgs();

			e.Title = "Progress";
			e.Minimum = minimum;
			e.Maximum = maximum;
			e.Value = value;

			if (value < minimum)
			{
				value = minimum;
			}

			if (value > maximum)
			{
				value = maximum;
			}


			e.Status = status;

			if (Progress != null)
			{
				Progress(this, e);
			}


		}

        void onProgressCompleted()
        {  
            ProgressEventArgs e = new ProgressEventArgs();

            if (ProgressCompleted != null)
            {
                ProgressCompleted(this, e);
            }
        }

		/// <summary>
		/// Registers the child types a scenery file may hold and sets treeOrder.
		/// </summary>
		protected override void loadChildren()
		{
			base.loadChildren ();

			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.ExclusionRectangle, 0, -1));	
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Airport, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Marker, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Vor, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Ndb, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Boundary, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Waypoint, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.Geopol, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.ExtrusionBridge, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.ModelData, 0, -1));
			children.Add(FSCommon.MetaDataFactory.New(FSEnums.SceneryObjectType.SceneryObject, 0, -1));

			// treeOrder is a comma-separated list of type names that also includes types not
			// registered as children above.
			treeOrder = "ExclusionRectangle,Airport,Marker,Vor,Ndb,Boundary,Waypoint,Geopol,ExtrusionBridge,";
			treeOrder = treeOrder + "ModelData,SceneryObject,AttachedObject,BiasXYZ,Beacon,Effect,FlatRoofBuilding,RidgeRoofBuilding,GenericBuilding,";
			treeOrder = treeOrder + "PeakedRoofBuilding,SlantRoofBuilding,PyramidalBuilding,MultiSidedBuilding,LibraryObject,Trigger,Windsock";
		}

		/// <summary>
		/// Setting the lists other than excludes to null means that any method using them after disposal will throw.
		/// </summary>
		protected override void dispose(bool disposing)
		{
			// The disposed check means a repeat call skips this cleanup, while base.dispose still
			// runs on every call.
			if (! this.disposed)
			{
				if (disposing)
				{
					// dispose managed resources

					excludes = new ArrayList();
					airports = null;
					markers = null;
					vors = null;
					ndbs = null;
					waypoints = null;
					sceneryObjects = null;
					bridges = null;
					models = null;
					boundaries = null;
					geopols = null;
					unknowns = null;
					taxiwaySignGroups = null;
					services = null;
					addedAirportData = null;
					nameLists = null;
					signs = null;
					// Removing a newly made delegate works because delegates for the same instance
					// and method compare equal.
					FSCommon.ByteArray.RawDataError -= new DecompileLogHandler(byteArray_Error);
				}
			}

			base.dispose ( disposing);
		}

		/// <summary>
		/// Progress, ProgressCompleted and LogEntry are raised only when a handler is attached.
		/// </summary>
		public event ProgressHandler Progress;
        public event ProgressHandler ProgressCompleted;       
		public event LogEventHandler LogEntry;
	}
}
