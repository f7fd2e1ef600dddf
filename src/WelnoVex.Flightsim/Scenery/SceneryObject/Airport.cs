/*
 * Represents one airport record of a binary scenery file and turns it into an editable tree of
 * child objects, then back into XML source text. The constructor records parent and offset,
 * registers the allowed child kinds and, when given more than one byte, parses the fixed header.
 * It then walks the variable subrecords, creating a child object for each; most go into items, and
 * runways go into their own list. Code walks items, routes each child's text into a per-kind
 * buffer, and writes the buffers in a fixed order inside one Airport element. The subrecord walk
 * keeps the current subrecord's type and size in fields, and the loop step reads that size.
 */
namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    using System;
    using System.Collections.Generic;
    using WelnoVex.General;
    using WelnoVex.Flightsim.Common;
    using WelnoVex.Flightsim.Scenery.SceneryFile;
    using WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord;
    using WelnoVex.Flightsim.Enumerations;
    using System.ComponentModel;
    using WelnoVex.Flightsim.Types;

    #region Airport class
    [Serializable]
    [DefaultProperty("Name")]
    public class Airport : SceneryBase
    {
        #region member variables
        /// <summary>
        /// Set to FSX or FS9 from the record type while the header is parsed; stays empty for an
        /// airport built without data.
        /// </summary>
        private string fsVersion = string.Empty;
        /// <summary>
        /// The three counts are copied from single header bytes, so each ranges from 0 to 255, and
        /// they are only reported through the Debug properties.
        /// </summary>
        private int runwayCount;				//offset = 0
        private int comCount;					//offset = 1
        private int startCount;				//offset = 2
        private bool deleteRecord;				//offset = 4 Bit7
        private FSMagVar magVar = new FSMagVar();
        private FSDimension airportTestRadius = new FSDimension();
        private FSIdent icao = new FSIdent(true);
        private string airportName = string.Empty;
        /// <summary>
        /// Runway subrecords are collected here rather than in items.
        /// </summary>
        private List<Runway> runways = new List<Runway>();
        /// <summary>
        /// Set only while the header is parsed; TowerObject subrecords attach their library object
        /// to the Tower held in items.
        /// </summary>
        private Tower tower;
        /// <summary>
        /// Raw scaled value; the TrafficScalar property divides it by 65535.
        /// </summary>
        private int trafficScalar;
        private string region;
        private string country;
        private string state;
        private string city;
        /// <summary>
        /// Set when an AirportDelete subrecord is parsed and stays null otherwise.
        /// </summary>
        private AirportDelete deleteAirport;
        /// <summary>
        /// Header record type; 0x3C selects the longer header that stores a traffic scalar.
        /// </summary>
        private short recordType;
        /// <summary>
        /// Type and total size, header included, of the subrecord being parsed. The loop step uses
        /// subRecordSize to reach the next subrecord, so a case that changes it, such as Apron,
        /// changes how far the walk jumps.
        /// </summary>
        private AirportElementID subRecordType;
        private int subRecordSize;
        private int indexer;
        #endregion
        #region constructors
        /// <summary>
        /// Parent and offset are set before the shared setup, so child registration and the Created
        /// notification run with them in place. Data is parsed only when rawdata holds more than
        /// one byte, so an empty or single-byte array yields a blank airport. A null array throws
        /// on the Length check.
        /// </summary>
        public Airport(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            constructor(objectName);
            if (rawdata.Length > 1) Decompile(rawdata);
        }
        /// <summary>
        /// Order matters here: the type is set before the base setup, and the children are
        /// registered before the Created change is raised.
        /// </summary>
        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Airport;
            base.Constructor(objectName);
            this.compiler = FSCompiler.BGLComp;
            this.canCompile = true;
            loadChildren();
            this.OnObjectChange(ObjectChangedType.Created);
        }

        /// <summary>
        /// create all child items
        /// </summary>
        protected override void loadChildren()
        {
            // Registers every child kind this airport can hold. Tower, Services and DeleteAirport
            // pass 1 as the last argument, and every other kind passes -1.
            base.loadChildren();
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayPoints, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayParkings, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayPaths, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayName, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Tower, 0, 1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Services, 0, 1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Com, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Runway, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.RunwayAlias, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Apron, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.ApronEdgeLights, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwaySign, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Waypoint, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Approach, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Ndb, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Helipad, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Start, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Jetway, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.BlastFence, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.BoundaryFence, 0, -1));

            children.Add(MetaDataFactory.New(SceneryObjectType.DeleteAirport, 0, 1));
            children.Add(MetaDataFactory.New(SceneryObjectType.DeleteFrequency, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.DeleteRunway, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.DeleteStart, 0, -1));
            // treeOrder is one comma-separated list built over four statements, and each piece
            // ends with a comma so the next piece joins cleanly.
            this.treeOrder = "DeleteAirport,DeleteFrequency,DeleteRunway,DeleteStart,Tower,Services,Com,Runway,";
            treeOrder += "RunwayAlias,Helipad,Start,Apron,ApronEdgeLights,Approach,Jetway,";
            treeOrder += "TaxiwayPoints,TaxiwayParkings,TaxiwayPaths,TaxiwayNames,TaxiwaySigns,";
            treeOrder += "Waypoint,Ndb,BlastFence,BoundaryFence";
        }
        #endregion
        #region interface members
        #region inherited methods
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }
        #endregion
        #region public properties
        [Browsable(false)]
        public FSPoint ARP
        {
            get
            {
                // Builds a new point on each call from the airport's latitude and longitude;
                // altitude is not carried into it.
                FSPoint arp = new FSPoint();
                arp.Latitude.Decimal = latitude.Decimal;
                arp.Longitude.Decimal = longitude.Decimal;
                return arp;
            }
        }
        [Category("Location")]
        public string Region
        {
            get { return this.region; }
            set { this.region = value; }
        }

        [Category("Location")]
        public string Country
        {
            get { return this.country; }
            set { this.country = value; }
        }
        [Category("Location")]
        public string State
        {
            get { return this.state; }
            set { this.state = value; }
        }
        [Category("Location")]
        public string City
        {
            get { return this.city; }
            set { this.city = value; }
        }
        [Category("Debug")]
        [Browsable(false)]
        public bool DeleteRecord
        {
            get { return deleteRecord; }
            set { this.deleteRecord = value; }
        }
        [Category("Object")]
        public string FSVersion
        {
            // Read-only; it is filled only while the header is parsed.
            get { return fsVersion; }
        }
        [Category("Location")]
        [Description("Latitude of Airport")]
        public string Latitude
        {
            get { return latitude.Value; }
            set { latitude.Value = value; }
        }
        [Category("Location")]
        [Description("Longitude of Airport")]
        public string Longitude
        {
            get { return longitude.Value; }
            set { longitude.Value = value; }
        }
        [Category("Location")]
        [Description("Altitude of Airport in the defined altitude units")]
        public double Altitude
        {
            get { return altitude.Value; }
            set { altitude.Value = value; }
        }
        [Category("Location")]
        [Description("Magnetic Variation of Airport")]
        public double MagVar
        {
            get { return magVar.Degrees; }
            set { magVar.Degrees = value; }
        }
        [Category("Description")]
        [Description("Name of Airport")]
        public string AirportName
        {
            get { return airportName; }
            set { this.airportName = value; }
        }
        [Category("Debug")]
        [Description("number of runways as defined in the airport record")]
        [Browsable(false)]
        public int RunwayCount
        {
            get { return runwayCount; }
        }
        [Category("Debug")]
        [Description("number of starts as defined in the airport record")]
        [Browsable(false)]
        public int StartCount
        {
            get { return startCount; }
        }
        [Category("Debug")]
        [Description("number of com records as defined in the airport record")]
        [Browsable(false)]
        public int ComCount
        {
            get { return comCount; }
        }
        [Browsable(false)]
        public List<Runway> Runways
        {
            // Returns the list itself, so callers that add or remove runways change the airport's
            // own collection.
            get { return runways; }
        }
        [Category("Description")]
        public string ICAO
        {
            get { return icao.ID; }
            set { icao.ID = value; }
        }
        [Category("Description")]
        public double TrafficScalar
        {
            // The setter truncates and the getter rounds to two places. Example: setting 0.7
            // stores (int)45874.5 = 45874, and reading gives 45874 / 65535 = 0.69999, which rounds
            // back to 0.7.
            get { return Math.Round(((double)trafficScalar / 65535), 2); }
            set { trafficScalar = (int)(value * 65535); }
        }
        [Category("Description")]
        public double AirportTestRadius
        {
            get { return airportTestRadius.Value; }
            set { airportTestRadius.Value = value; }
        }
        [Browsable(false)]
        public AirportDelete DeleteAirport
        {
            get { return deleteAirport; }
        }//if not null then there are deletes under the airport record
        [Browsable(false)]
        public Tower Tower //used by the frequencies to add the DeleteFrequency Records
        {
            get { return tower; }
        }
        #endregion
        #endregion
        #region overriden methods
        /// <summary>
        /// Emits the airport as one Airport element: the attributes first, then the children's text
        /// grouped by kind in a fixed order, whatever order items holds.
        /// </summary>
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            // One buffer for each output group; children are sorted into these and the groups are
            // appended after the loop.
            XmlCode code = new XmlCode(false);
            XmlCode runway = new XmlCode(false);
            XmlCode helipad = new XmlCode(false);
            XmlCode start = new XmlCode(false);
            XmlCode com = new XmlCode(false);
            XmlCode apron = new XmlCode(false);
            XmlCode apronlight = new XmlCode(false);
            XmlCode taxiparking = new XmlCode(false);
            XmlCode taxipoint = new XmlCode(false);
            XmlCode taxipath = new XmlCode(false);
            XmlCode taxiname = new XmlCode(false);
            XmlCode approach = new XmlCode(false);
            XmlCode waypoint = new XmlCode(false);
            XmlCode ndb = new XmlCode(false);
            XmlCode taxisign = new XmlCode(false);
            XmlCode fence = new XmlCode(false);
            XmlCode jetway = new XmlCode(false);
            XmlCode delete = new XmlCode(false);
            code.OpenElement("Airport");
            // Only SDE output carries the base object's own text, placed right after the element
            // opens.
            if (fileType == FileType.SDE) code.Include(base.Code(compileVersion, fileType));
            code.Attribute("region", region, true);
            code.Attribute("country", country, true);
            code.Attribute("state", state, true);
            code.Attribute("city", city, true);
            // Only the ampersand is escaped; every other character in the name goes out unchanged.
            string escapedName = airportName.Replace("&", "&amp;");
            code.Attribute("name", escapedName, true);
            code.Attribute("lat", this.latitude.Decimal, false);
            code.Attribute("lon", this.longitude.Decimal, false);
            code.Attribute("alt", this.altitude.Value, altitude.Format, false);
            code.Attribute("magvar", this.magVar.Degrees, true);
            code.Attribute("trafficScalar", this.TrafficScalar, true);
            code.Attribute("airportTestRadius", this.airportTestRadius.Value, airportTestRadius.Format, true);
            code.Attribute("ident", this.icao.ID, false);
            // All attributes must be written before CloseAttribute, because everything after it
            // becomes element content.
            code.CloseAttribute();
            // Tower, DeleteAirport and Services are written straight into code in item order, so
            // they come before every buffered group; all other kinds are buffered. The singular
            // and plural taxiway type names share one buffer each. A child of any unlisted kind
            // throws and stops the whole output.
            foreach (SceneryBase child in items)
            {
                string compiledValue = child.Code(compileVersion, fileType);
                switch (child.Type)
                {
                    case SceneryObjectType.Tower: code.Include(compiledValue); break;
                    case SceneryObjectType.DeleteAirport: code.Include(compiledValue); break;
                    case SceneryObjectType.DeleteFrequency: delete.Include(compiledValue); break;
                    case SceneryObjectType.DeleteRunway: delete.Include(compiledValue); break;
                    case SceneryObjectType.DeleteStart: delete.Include(compiledValue); break;
                    case SceneryObjectType.Runway: runway.Include(compiledValue); break;
                    case SceneryObjectType.RunwayAlias: runway.Include(compiledValue); break;
                    case SceneryObjectType.Helipad: helipad.Include(compiledValue); break;
                    case SceneryObjectType.Start: start.Include(compiledValue); break;
                    case SceneryObjectType.Com: com.Include(compiledValue); break;
                    case SceneryObjectType.Apron: apron.Include(compiledValue); break;
                    case SceneryObjectType.ApronEdgeLights: apronlight.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayName: taxiname.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayNames: taxiname.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayParkings: taxiparking.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayParking: taxiparking.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayPath: taxipath.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayPaths: taxipath.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayPoints: taxipoint.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwayPoint: taxipoint.Include(compiledValue); break;
                    case SceneryObjectType.Approach: approach.Include(compiledValue); break;
                    case SceneryObjectType.Waypoint: waypoint.Include(compiledValue); break;
                    case SceneryObjectType.Ndb: ndb.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwaySign: taxisign.Include(compiledValue); break;
                    case SceneryObjectType.TaxiwaySigns: taxisign.Include(compiledValue); break;
                    // Each Services child gets its own Services wrapper.
                    case SceneryObjectType.Services: code.Include("<Services>"); code.Include(compiledValue); code.Include("</Services>"); break;
                    case SceneryObjectType.BoundaryFence: fence.Include(compiledValue); break;
                    case SceneryObjectType.BlastFence: fence.Include(compiledValue); break;
                    case SceneryObjectType.Jetway: jetway.Include(compiledValue); break;
                    default: throw new Exception("Invalid type in Airport Compiler");
                }
            }
            // Deletes come first, then runways, helipads and so on; reordering these lines changes
            // the element order in the output.
            code.Include(delete.Output);
            code.Include(runway.Output);
            code.Include(helipad.Output);
            code.Include(start.Output);
            code.Include(com.Output);
            // The Aprons wrapper is written only when at least one apron produced text, so an
            // airport without aprons gets no empty element.
            if (apron.Output.Length > 0)
            {
                code.Include("<Aprons>");
                code.Include(apron.Output);
                code.Include("</Aprons>");
            }
            code.Include(apronlight.Output);
            code.Include(taxipoint.Output);
            code.Include(taxiparking.Output);
            code.Include(taxiname.Output);
            code.Include(taxipath.Output);
            code.Include(approach.Output);
            code.Include(waypoint.Output);
            code.Include(ndb.Output);
            code.Include(taxisign.Output);
            code.Include(fence.Output);
            code.Include(jetway.Output);

            code.CloseElement("Airport");
            return code.Output;
        }
        #endregion
        #region decompiling methods
        /// <summary>
        /// Reads the fixed header at known byte offsets, then hands any remaining bytes to the
        /// subrecord walk. Example: record type 0x3C reads the traffic scalar at byte 52 and starts
        /// the subrecords at 56; any other type starts them at 52.
        /// </summary>
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            this.recordType = BitConverter.ToInt16(rawdata, 0);
            this.RecordSize = BitConverter.ToInt32(rawdata, 2);
            // The runway, com and start counts are single bytes at positions 6, 7 and 8.
            runwayCount = rawdata[6];
            comCount = rawdata[7];
            startCount = rawdata[8];
            Flags flags = new Flags();
            // Bit 7 of byte 10 marks the record as a delete.
            this.deleteRecord = flags.Get(rawdata[10], 7);
            longitude.Bgl = BitConverter.ToInt32(rawdata, 12);		//4
            latitude.Bgl = BitConverter.ToInt32(rawdata, 16);		//4
            altitude.Bgl = BitConverter.ToInt32(rawdata, 20);		//4
            // The tower gets the 12 bytes from 24 through 35, with an absolute offset of offset +
            // 24. It is added to items before any subrecord, so later TowerObject entries can find
            // it.
            tower = new Tower("Tower", ByteArray.Get(rawdata, 24, 12), offset + 24, this);
            items.Add(tower);
            magVar.Bgl = BitConverter.ToSingle(rawdata, 36);		//4
            this.icao.Bgl = BitConverter.ToUInt32(rawdata, 40);					//4
            // Services takes the 4 bytes at 48 and is positioned at offset + 48.
            Services services = new Services("Services", ByteArray.Get(rawdata, 48, 4), offset + 48, this);
            items.Add(services);
            int localPointer = 52;
            switch (recordType)
            {
                case 0x3C://60
                    {
                        fsVersion = "FSX";
                        this.trafficScalar = BitConverter.ToInt32(rawdata, 52); 	//4
                        localPointer = 56;
                    }
                    break;
                default:
                    {
                        fsVersion = "FS9";
                        // FS9 records store no scalar, so a default is used: 45875 / 65535 reads
                        // back through TrafficScalar as 0.7.
                        this.trafficScalar = 45875;					//4
                        this.addOffset("trafficScalar", 52, DataType.DWord);
                    }
                    break;
            }
            // The test radius is not read from the record; every parsed airport gets 5000 meters.
            this.airportTestRadius.Meters = 5000;
            // A record that ends right after the header has no subrecords to walk.
            if (localPointer == rawdata.Length) return;
            this.decompileVariableEntries(rawdata, localPointer);
            return;
        }
        private void decompileVariableEntries(byte[] rawdata, int localPointer)
        {
            // Each pass reads a 6-byte header, made of a 2-byte type and a 4-byte size that counts
            // the header, and moves past it. The step then adds subRecordSize - 6, so the net move
            // is the full size. Example: a 20-byte subrecord at 56 has its body at 62, and the
            // next one starts at 76.
            for (; localPointer < (this.recordSize - 6); localPointer += this.subRecordSize - 6)
            {
                this.subRecordType = (AirportElementID)BitConverter.ToInt16(rawdata, localPointer);
                this.subRecordSize = BitConverter.ToInt32(rawdata, localPointer + 2);
                localPointer += 6;
                switch (this.subRecordType)
                {
                    case AirportElementID.Name:
                        {
                            // The body after the header holds the name. The display name becomes
                            // the ICAO ident, a spaced hyphen and the airport name, so it depends
                            // on icao having been read in the header.
                            this.airportName = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, localPointer, this.subRecordSize - 6), true);
                            this.name = string.Format("{0} - {1}", this.icao.ID, this.airportName);
                            break;
                        }
                    case AirportElementID.Runway:
                        {
                            // Each subrecord object receives the bytes starting at its own header
                            // (localPointer - 6), subRecordSize bytes long, and its absolute
                            // position is offset plus that start.
                            Runway run = new Runway(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            runways.Add(run);
                            break;
                        }
                    case AirportElementID.Helipad:
                        {
                            Helipad heli = new Helipad(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(heli);
                            break;
                        }
                    case AirportElementID.Start:
                        {
                            Start stt = new Start(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(stt);
                            break;
                        }
                    case AirportElementID.AirportDelete:
                        {
                            // The delete record also receives fsVersion, which is already set by
                            // the time the header parse finishes.
                            deleteAirport = new AirportDelete(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), this.fsVersion, offset + localPointer - 6, this);
                            items.Add(deleteAirport);
                            break;
                        }
                    case AirportElementID.Com:
                        {
                            Com com = new Com(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(com);
                            break;
                        }
                    case AirportElementID.Taxipoint:
                        {
                            TaxiPointCollection taxipt = new TaxiPointCollection("Taxiway Points", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(taxipt);
                            break;
                        }
                    case AirportElementID.Parking:
                        {
                            TaxiParkingCollection taxipark = new TaxiParkingCollection("Taxiway Parking", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(taxipark);
                            break;
                        }
                    case AirportElementID.ParkingX:
                        {
                            // ParkingX is handled exactly like Parking.
                            TaxiParkingCollection taxipark = new TaxiParkingCollection("Taxiway Parking", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(taxipark);
                            break;
                        }
                    case AirportElementID.Taxipath:
                        {
                            TaxiPathCollection taxipath = new TaxiPathCollection("Taxiway Paths", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(taxipath);
                            break;
                        }
                    case AirportElementID.Taxiname:
                        {
                            TaxiNameCollection taxiname = new TaxiNameCollection("Taxiway Names", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(taxiname);
                            break;
                        }
                    case AirportElementID.Apron:
                        {
                            // An Apron subrecord must be followed directly by an Apron2 one. The
                            // byte at the start of the next subrecord is compared with Apron2, the
                            // second size is added to subRecordSize, and the Apron gets both
                            // records as one array. Because the step uses the enlarged size, the
                            // walk then skips past Apron2. Example: sizes 30 and 50 give an
                            // 80-byte array and an 80-byte jump.
                            int newPointer = localPointer + this.subRecordSize - 6;
                            if (rawdata[newPointer] != (int)AirportElementID.Apron2)
                                throw new System.Exception("No second Apron record Found");
                            int size = BitConverter.ToInt32(rawdata, newPointer + 2);
                            this.subRecordSize += size;
                            Apron apron = new Apron("Apron", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(apron);
                        }
                        break;
                    case AirportElementID.Apron2:
                        // An Apron2 reached on its own means no Apron came directly before it.
                        throw new System.Exception("Found Apron2 record with no apron1 record");
                    case AirportElementID.ApronLights:
                        {
                            ApronEdgeLightCollection aprlight = new ApronEdgeLightCollection(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(aprlight);
                            break;
                        }
                    case AirportElementID.Approach:
                        {
                            Approach approach = new Approach("", ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(approach);
                            break;
                        }
                    case AirportElementID.BoundaryFence:
                        {
                            Fence fences = new Fence(string.Empty, SceneryObjectType.BoundaryFence, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(fences);
                            break;
                        }
                    case AirportElementID.BlastFence:
                        {
                            Fence fences = new Fence(string.Empty, SceneryObjectType.BlastFence, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(fences);
                            break;
                        }
                    case AirportElementID.Jetway:
                        {
                            Jetway jw = new Jetway(string.Empty, ByteArray.Get(rawdata, (localPointer - 6), this.subRecordSize), offset + localPointer - 6, this);
                            items.Add(jw);
                            break;
                        }
                    case AirportElementID.TowerObject:
                        {
                            //for the Airport object, this is actually a LIbraryobject with no tag
                            int size = BitConverter.ToInt16(rawdata, localPointer);
                            // The size comes from a 2-byte value at the start of the body, and the
                            // library object's bytes start 4 bytes into the body rather than at
                            // the subrecord header. The object is added under every Tower already
                            // in items, here the one created from the header.
                            SceneryObject libobj = new SceneryObject("Tower Object", SceneryObjectType.LibraryObject, ByteArray.Get(rawdata, (localPointer + 4), size), offset + localPointer + 4, this);
                            foreach (SceneryBase item in this.items)
                            {
                                if (item is Tower) item.Items.Add(libobj);
                            }
                            break;
                        }
                    case AirportElementID.Background:
                        {//a marker for the start of the subrecords
                            // continue still runs the loop step, so the marker's whole size is
                            // skipped like any other subrecord.
                            continue;
                        }
                    default:
                        {
                            // Any other subrecord type throws and ends the parse, but subrecords
                            // read before it have already been added.
                            throw new System.Exception(
                                string.Format("Unknown ID {0} found in airport record",
                                    this.subRecordType));
                        }
                }
            }
        }
        #endregion
    }
    #endregion
}
