using System;
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryElement;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject {
	/// <summary>
	/// Represents a Vor or Ils objects
	/// </summary>
	[Serializable]
	public class Vor : SceneryBase {
		#region Member Variables
		private VorType				vorType;
		private string				end;
		private double				width;
		private GlideSlope			glideSlope;
		private DME					dme;
		private bool				onAirport;
		/// <summary>
		/// Stored in hertz. 108000000 Hz is 108.000 MHz, the lowest value the Frequency setter
		/// accepts.
		/// </summary>
		private double				frequency = 108000000;
		private FSDistance			range = new FSDistance();
		private FSMagVar			magVar = new FSMagVar();
		private FSVorFlags			vorFlags = new FSVorFlags();
		private FSIdent				ident = new FSIdent(true);
		private FSRegion			regionID = new FSRegion();
		private FSIdent				airportID = new FSIdent(false);
		private string				vorName;
		private string				runwayID;
		#endregion

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="objectName">Name given to this object</param>
		/// <param name="rawdata">Byte Array containing BGL file information</param>
		/// <param name="offset">Offset in file array where data is located</param>
		/// <param name="parent">Parent object</param>
		public Vor (string objectName, SceneryObjectType thisType, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
			this.offset = offset;
			constructor(objectName, thisType);
			// A rawdata array of length 0 or 1 builds an empty object and skips decoding.
			if (rawdata.Length > 1) Decompile(rawdata);
		}
		private void constructor (string objectName, SceneryObjectType thisType) {
			type = thisType;
			if (type == SceneryObjectType.Ils) vorType = VorType.ILS;
			else vorType = VorType.UNKNOWN;

			if (objectName != string.Empty) name = objectName;
			else name = type.ToString();
			compiler = FSCompiler.BGLComp;
			canCompile = true;

			// Child slots are loaded after the type is set, because loadChildren only adds the
			// GlideSlope slot for Ils.
			loadChildren ();
		}

		protected override void loadChildren () {
			base.loadChildren ();
			children.Add(MetaDataFactory.New(SceneryObjectType.DME, 0, 1));
			children.Add(MetaDataFactory.New(SceneryObjectType.VisualModel, 0, 1));
			if (type == SceneryObjectType.Ils) children.Add(MetaDataFactory.New(SceneryObjectType.GlideSlope, 0, 1));
			treeOrder = "DME,GlideSlope,VisualModel";
		}

		/// <summary>
		/// Output object in XML format
		/// </summary>
		/// <param name="compileVersion">Target FS version</param>
		public override string Code (FSVersion compileVersion, FileType fileType) {
			XmlCode result = new XmlCode(false);
			// The choice of element is made on VorType, not on the object type, so editing VorType
			// in the grid changes which element is written.
			if (VorType == VorType.ILS) {
				result.OpenElement("Ils");
				if (fileType == FileType.SDE) result.Include(base.Code(compileVersion, fileType));
				result.Attribute("lat", latitude.Decimal, false);
				result.Attribute("lon", longitude.Decimal, false);
				result.Attribute("alt", altitude.Value, altitude.Format, false);
				result.Attribute("heading", heading, false);
				// Hertz are converted to MHz with three decimals, for example 110300000 becomes
				// "110.300".
				result.Attribute("frequency", frequency / 1000000d, "####.000", false);
				result.Attribute("end", end, false);
				result.Attribute("range", range.Value, range.Format, false);
				result.Attribute("magvar", magVar.Degrees, false);
				result.Attribute("ident", ident.ID, false);
				result.Attribute("width", width, false);
				result.Attribute("name", vorName, false);
				result.CloseAttribute("backCourse", vorFlags.Backcourse);
				foreach (SceneryBase child in items) {
					result.Include(child.Code(compileVersion, fileType));
				}
				result.CloseElement("Ils");
			} else {
				result.OpenElement("Vor");
				if (fileType == FileType.SDE) result.Include(base.Code(compileVersion, fileType));
				// Booleans are upper-cased, so the output reads "TRUE" or "FALSE".
				result.Attribute("dme", vorFlags.DMEPresent.ToString().ToUpper(),false);
				result.Attribute("dmeOnly",vorFlags.DMEOnly.ToString().ToUpper(),false);
				result.Attribute("lat", latitude.Decimal, false);
				result.Attribute("lon", longitude.Decimal, false);
				result.Attribute("alt", altitude.Value, altitude.Format, false);
				result.Attribute("type", VorType.ToString(), false);
				result.Attribute("frequency", frequency / 1000000d, "####.000", false);
				result.Attribute("range", range.Value, range.Format, false);
				result.Attribute("magvar", magVar.Degrees, false);
				result.Attribute("region", regionID.ID, true);
				result.Attribute("ident", ident.ID, false);
				result.CloseAttribute("name", vorName);
				foreach (SceneryBase child in items) {
					result.Include(child.Code(compileVersion, fileType));
				}
				result.CloseElement("Vor");
			}

			return result.Output;
		}

		public override ObjectDraw Draw () {
			throw new Exception("The method or operation is not implemented.");
		}

		#region Properties
		/// <summary>
		/// Gets the RunwayId that the ILS signal applies to if one applies
		/// </summary>
		[Browsable(false)]
		public string RunwayID {
			get { return runwayID; }
		}
		/// <summary>
		/// Gets a value indicate whether or not the vor or ils is on an airport
		/// </summary>
		[Category("Description")]
		[ReadOnly(true)]
		public bool OnAirport {
			get { return onAirport; }
			set { onAirport = value; }
		}
		/// <summary>
		/// Gets or sets the name of the VOR or ILS signal
		/// </summary>
		[Category("Description")]
		public string VorName {
			get { return vorName; }
			set { vorName = value; }
		}
		/// <summary>
		/// Gets or sets the type of Vor - VOR or ILS
		/// </summary>
		[Category("Description")]
		public VorType VorType {
			get { return vorType; }
			set { vorType = value; }
		}
		/// <summary>
		/// Gets or sets the latitude of the object
		/// </summary>
		[Category("Location")]
		public string Latitude {
			get {
				return latitude.Value;
			}
			set {
				latitude.Value = value;
			}
		}
		/// <summary>
		/// Gets or sets the longitude of the object
		/// </summary>
		[Category("Location")]
		public string Longitude {
			get {
				return longitude.Value;
			}
			set {
				longitude.Value = value;
			}
		}
		/// <summary>
		/// Gets or sets the Altitude of the object
		/// </summary>
		[Category("Location")]
		public double Altitude {
			get { return altitude.Value; }
			set { altitude.Value = value; }
		}
		/// <summary>
		/// Gets or sets the magnetic variation
		/// </summary>
		[Category("Location")]
		public double MagVar {
			get { return magVar.Degrees; }
			set { magVar.Degrees = value; }
		}
		/// <summary>
		/// Gets or sets the heading 
		/// </summary>
		[Category("Description")]
		public double Heading {
			get { return heading; }
			set { heading = value; }
		}
		/// <summary>
		/// Gets or sets the frequency setting
		/// </summary>
		[Category("Description")]
		[Description("Vor Frequency.  Must be between 108.0 and 136.992")]
		public double Frequency {
			get { return frequency / 1000000d; }
			set { 
				// The value is in MHz and is stored in hertz, for example 110.3 becomes 110300000.
				// Values outside the range throw, and the stored frequency is left as it was.
				if (value < 108.0 || value > 136.992) throw new Exception("Vor Frequency must be between 108.0 and 136.992");
				frequency = value * 1000000d;
			}
		}
		/// <summary>
		/// Gets or sets the range of the signal
		/// </summary>
		[Category("Description")]
		public double Range {
			get { return range.Value; }
			set { range.Value = value; }
		}
		/// <summary>
		/// Gets or sets the Ident
		/// </summary>
		[Category("Description")]
		public string Ident {
			get { return ident.ID; }
			set { ident.ID = value; }
		}
		/// <summary>
		/// Gets or sets the regionID
		/// </summary>
		[Category("Description")]
		public string RegionID {
			get { return regionID.ID; }
			set { regionID.ID = value; }
		}
		/// <summary>
		/// Gets the AirportID
		/// </summary>
		[Category("Description")]
		public string AirportID {
			get { return airportID.ID; }
		}
		/// <summary>
		/// Gets or sets the glideslope
		/// </summary>
		[Browsable(false)]
		[Category("Description")]
		public GlideSlope Glideslope {
			get { return glideSlope; }
		}
		/// <summary>
		/// Gets or sets the Dme
		/// </summary>
		[Category("Description")]
		[Browsable(false)]
		public DME Dme {
			get { return dme; }
		}
		/// <summary>
		/// Gets or sets a value indicating whether or not the vor or ils contains a dme or not - if this is set to true
		/// the dme object has to exist for this to be true
		/// </summary>
		public bool DmeOnly {
			get { return vorFlags.DMEOnly; }
			set { vorFlags.DMEOnly = value; }
		}
		/// <summary>
		/// Gets or sets a value that represents the backcourse flag
		/// </summary>
		public bool Backcourse {
			get { return vorFlags.Backcourse; }
			set { vorFlags.Backcourse = value; }
		}
		/// <summary>
		/// Gets or sets a value indicating whether or not a glideslope exists in the object
		/// </summary>
		public bool GlideslopePresent {
			get { return vorFlags.GlideSlope; }
			set { vorFlags.GlideSlope = value; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether or not a DME is defined in for this vor or ils
		/// </summary>
		public bool DmePresent {
			get { return vorFlags.DMEPresent; }
			set { vorFlags.DMEPresent = value; }
		}
		/// <summary>
		/// Gets or sets a value indicating if the vor or ils is a nav vor
		/// </summary>
		public bool Nav {
			get { return vorFlags.NAV; }
			set { vorFlags.NAV = value; }
		}
		/// <summary>
		/// Gets or sets the end value
		/// </summary>
		[Category("Description")]
		public string End {
			get { return end; }
			set { end = value; }
		}
		/// <summary>
		/// Gets or sets the width
		/// </summary>
		public double Width {
			get { return width; }
			set { width = value; }
		}
		#endregion

		/// <summary>
		/// Converts raw byte data into the object
		/// </summary>
		/// <param name="rawdata">Byte Array containing BGL file information</param>
		public override void Decompile (byte[] rawdata) {
			#region SubRecord Data
			/*
				uint8	vor_ils_type	 		// setting defined by VorType enum
				uint8	vor_ils_flags	 		// Flags defined by Scenery_Vor_Flags enum
				int32	longitude				// bzmlongitude
				int32	latitude				// bzmlatitude
				int32	altitude				// meters
				int32	frequency				// in hertz
				float	range					// meters
				float	magvar					// magnetic variation in degrees
				uint32	identifier				// 4-char for VOR ASCII identifier. First character below
				uint32  region_id				// Contains RegionIndex (left 22 bits) and 4 bits of Airport RecordIndex (right 10 bits)
				uint32  airport_id				// Contains remaining right 22 bits of Airport RecordIndex
			 */
			#endregion;
			base.Decompile(rawdata);
			// The record fields start at byte 6, right after the 6-byte id and size header that
			// the base class handles.
			VorType = (VorType)rawdata[6];
			// The object type is switched to Ils after the type byte is read, so later output and
			// child handling treat the record as an ILS; the child slots are loaded again for it.
			if (VorType == VorType.ILS && type != SceneryObjectType.Ils) {
				type = SceneryObjectType.Ils;
				children.Clear();
				loadChildren();
			}
			vorFlags.Bgl = rawdata[7];
			longitude.Bgl = BitConverter.ToInt32(rawdata, 8);
			latitude.Bgl = BitConverter.ToInt32(rawdata, 12);
			altitude.Bgl = BitConverter.ToInt32(rawdata, 16);
			frequency = BitConverter.ToInt32(rawdata, 20);
			range.Bgl = BitConverter.ToSingle(rawdata, 24);
			magVar.Bgl = BitConverter.ToSingle(rawdata, 28);
			ident.Bgl = BitConverter.ToUInt32(rawdata, 32);

			// have to cast this int to uint for no sign extension - causes problems when regionID > 2048 (ie 111 0000 0001)
			int thisID = BitConverter.ToInt32(rawdata, 36);
			// The region is taken from bits 0 to 10 of the dword at byte 36.
			regionID.Bgl = (int)BitMath.Unpack(thisID, 0, 10);
			uint thisAirport = BitConverter.ToUInt32(rawdata, 36);
			// The same dword is read again as unsigned, and bits 11 to 31 give the airport ident.
			airportID.Bgl = BitMath.Unpack(thisAirport, 11, 31);

			#region SubRecord Info
			/*
				uint16 subrecord_section_type		// Designated in Scenery_VOR_SubRecordTypes enum
				uint32 subrecord_section_size;		// Size of SubRecord, may need to round up to clear 4-byte boundary
			*/
			#endregion
			int localPointer = 40; // start of sub record detail
			short subrecord_section_type;
			int subrecord_section_size;

			do {
				// Each subrecord header is 2 bytes of type plus 4 bytes of size. Fewer than 6
				// remaining bytes ends the loop.
				if (localPointer + 6 > rawdata.Length) break; // not enough data left for a subrecord header
				subrecord_section_type = BitConverter.ToInt16(rawdata, localPointer);
				localPointer += 2;
				subrecord_section_size = BitConverter.ToInt32(rawdata, localPointer);
				localPointer += 4;
				// a sized subrecord must cover its own header and lie within the record
				bool sizeInRange = subrecord_section_size >= 6 && subrecord_section_size <= rawdata.Length - (localPointer - 6);

				switch (subrecord_section_type) {
					case 20 : // 0x0014 - Localizer
						/*
							uint16	localizer_id
							uint32	localizer_size						// set to 46
							uint16	unknown
							float	heading
							float	width
						 */
						addOffset("localizerId", 40, DataType.Word); // basically the unique identifier for the record - is found elsewhere in the file and used to refer to this
						// These offsets are fixed at 40 onward, so they describe the bytes
						// correctly only when the localizer is the first subrecord.
						addOffset("localizerSize", 42, DataType.DWord);
						addOffset("unknown", 46, DataType.Word);
						addOffset("heading", 48, DataType.Float);
						addOffset("width", 52, DataType.Float);

						// The localizer reads its fields directly from the current position. Its
						// size field is not used to advance localPointer.
						localPointer +=2; // skip localizer id
						heading = BitConverter.ToSingle(rawdata, localPointer);
						localPointer += 4;
						width = BitConverter.ToSingle(rawdata, localPointer);
						localPointer += 4;
						break;
					case 21 : // 0x0015 - GlideSlope
						// A size that is too small or runs past the record ends the loop, because
						// localPointer is moved to the end.
						if (!sizeInRange) { localPointer = rawdata.Length; break; }
						// The child receives the whole subrecord including its header. Its file
						// offset is this record's offset plus the header's position.
						glideSlope = new GlideSlope("Glideslope", ByteArray.Get(rawdata,localPointer-6,subrecord_section_size), this.offset + (localPointer - 6), this);
						items.Add(glideSlope);
						localPointer += subrecord_section_size - 6;
						break;
					case 22 : // 0x0016 - DME
						if (!sizeInRange) { localPointer = rawdata.Length; break; }
						dme = new DME("DME", ByteArray.Get(rawdata,localPointer-6,subrecord_section_size), this.offset + (localPointer - 6), this);
						items.Add(dme);
						localPointer += subrecord_section_size - 6;
						break;
					case 25 : // 0x0019 - NAME
						if (!sizeInRange) { localPointer = rawdata.Length; break; }
						// BitConverter.ToString returns hex pairs such as "41-42", which
						// ConvertBitString turns back into text.
						vorName = BitConverter.ToString(rawdata,localPointer,subrecord_section_size-6); // 6 = size of subrecord header info
						vorName = FSConvert.ConvertBitString(vorName, true);
						addOffset("nameId", localPointer - 6, DataType.Word);
						addOffset("nameSize", localPointer - 4, DataType.DWord);
						addOffset("name", localPointer, DataType.String, ByteArray.Get(rawdata, localPointer, subrecord_section_size-6));
						localPointer += subrecord_section_size -6; // 6 only includes header info
						break;
					case 37 : // 0x0025 - SECTION_TYPE_VOR_AIRPORTID - currently undocumented
						if (!sizeInRange) { localPointer = rawdata.Length; break; }
						localPointer += subrecord_section_size - 6;
						break;
					case 23 : // 0x0017 - Cone Volume - not supported in this version - discard
						goto case 37;
					case 24 : // 0x0018 - Approach Lights - not supported in this version - discard
						goto case 37;
				}
			} while (localPointer < rawdata.Length-1);
			// The display name is the ident followed by the decoded name.
			name = ident.ID + " " + VorName;
			if (vorType == VorType.ILS) {
				// The last space-separated word of the name is taken as the runway. It is padded
				// to two digits, so "9" becomes "09" and "9L" becomes "09L".
				string rwy = WelnoVex.General.Common.NthField(vorName," ",999);
				switch(rwy.Length) {
					case 1 :
						rwy = "0" + rwy;
						break;
					case 2 :
						if (rwy[1] == 'L' || rwy[1] == 'C' || rwy[1] == 'R') rwy = "0" + rwy;
						break;
				}
				// The runway id is the airport ident directly followed by the runway, with no
				// separator.
				runwayID = airportID.ID + rwy;
			}
		}
	}
}
