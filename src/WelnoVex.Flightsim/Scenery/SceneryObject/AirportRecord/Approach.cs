using System;
using System.ComponentModel;

using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	/// <summary>
	/// Contains the approach data from an Airport Record
	/// </summary>
	[Serializable]
	public class Approach : SceneryBase
	{
		#region private properties
		private RunwayNumber runwayNumber;
		private ApproachType approachType;
		private RunwayDesignator runwayDesignator;
		private char suffix = ' ';
		private bool gpsOverlay;
		private FSIdent fixIdent = new FSIdent (false);
		private FSRegion fixRegion = new FSRegion ();
		private int transitionCount;
		private int approachLegCount;
		private int missedApproachLegCount;
		private FSIdent airportICAO = new FSIdent (false);
		private FixType fixType;
		private FSAltitude missedAltitude = new FSAltitude ();

		private Flags flags = new Flags ();
		#endregion private properties

		/// <summary>
		/// Constructor for compiling a new object from a SDE file
		/// </summary>
		/// <param name="objectName">The value of the name attribute from the SDE element</param>
		/// <param name="rawdata">a byte array containing the raw scenery data</param>
		/// <param name="offset">local offset pointer</param>
		/// <param name="parent">the parent object</param>
		public Approach (string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor (objectName);

			// As with Apron, an array of one byte or less skips decoding entirely.
			if (rawdata.Length > 1)
			{
				Decompile (rawdata);
			}
		}

		/// <summary>
		/// private constructor
		/// </summary>
		/// <param name="objectName">The value of the name attribute from the SDE element</param>
		private void constructor (string objectName)
		{
			this.type = SceneryObjectType.Approach;
			if (objectName != string.Empty)
				this.name = objectName;
			else
				this.name = this.type.ToString ();
			this.compiler = SceneryFile.FSCompiler.BGLComp;
			// Approaches are marked as not sortable.
			this.isSortable = false;

			this.loadChildren ();
		}

		protected override void loadChildren ()
		{
			base.loadChildren ();

			// At least one approach leg is required, while missed approach legs and transitions
			// may be absent.
			this.children.Add (MetaDataFactory.New (SceneryObjectType.ApproachLeg, 1, -1));
			this.children.Add (MetaDataFactory.New (SceneryObjectType.MissedApproachLeg, 0, -1));
			this.children.Add (MetaDataFactory.New (SceneryObjectType.Transition, 0, -1));

			this.treeOrder = "ApproachLeg,MissedApproachLeg,Transition";
		}

		/// <summary>
		/// Constructs the XML code to describe this BGL object
		/// </summary>
		/// <param name="compileVersion">Compile as FS9 or FSX</param>
		/// <param name="fileType">Compile as BGL or SDE</param>
		/// <returns>An XML string describing this SDE object</returns>
		public override string Code (FSVersion compileVersion, SceneryFile.FileType fileType)
		{
			XmlCode code = new XmlCode (false);
			// Children are collected into separate buffers so that each kind is written as one
			// group, whatever order the items are in.
			XmlCode legs = new XmlCode (false);
			XmlCode missedLegs = new XmlCode (false);
			XmlCode transitions = new XmlCode (false);

			code.OpenElement ("Approach");
			if (fileType == SceneryFile.FileType.SDE)
				code.Include (base.Code (compileVersion, fileType));
			code.Attribute ("type", this.approachType.ToString (), false);

			// numbered runways drop the leading character of the enumeration name
			if (this.runwayNumber < RunwayNumber.NORTH)
				code.Attribute ("runway", this.runwayNumber.ToString ().Substring (1), false);
			else
				code.Attribute ("runway", this.runwayNumber.ToString (), false);
			code.Attribute ("designator", this.runwayDesignator.ToString (), false);
			if (suffix != '\0')
				code.Attribute ("suffix", suffix.ToString (), true);
			code.Attribute ("gpsOverlay", this.gpsOverlay, false);
			code.Attribute ("fixType", this.fixType.ToString (), false);
			code.Attribute ("fixRegion", this.fixRegion.ID, false);
			code.Attribute ("fixIdent", this.fixIdent.ID, false);
			code.Attribute ("altitude", this.altitude.Value, this.altitude.Format, false);
			code.Attribute ("heading", this.Heading, false);
			code.CloseAttribute ("missedAltitude", this.missedAltitude.Value, this.missedAltitude.Format);

			SceneryObjectType childType;
			string childCode;

			foreach (SceneryBase child in this.items)
			{
				childType = child.Type;
				childCode = child.Code (compileVersion, fileType);
				if (childType == SceneryObjectType.ApproachLeg)
					legs.Include (childCode);

				if (childType == SceneryObjectType.MissedApproachLeg)
					missedLegs.Include (childCode);

				if (childType == SceneryObjectType.Transition)
					transitions.Include (childCode);
			}

			// A wrapper element is written only when at least one leg of that kind exists, so an
			// empty list produces no empty element.
			if (legs.Output.Length > 0)
			{
				code.Include ("<ApproachLegs>");
				code.Include (legs.Output);
				code.CloseElement ("ApproachLegs");
			}

			if (missedLegs.Output.Length > 0)
			{
				code.Include ("<MissedApproachLegs>");
				code.Include (missedLegs.Output);
				code.CloseElement ("MissedApproachLegs");
			}

			// Transitions are written without a wrapper element.
			code.Include (transitions.Output);

			code.CloseElement ("Approach");
			return code.Output;
		}


		/// <summary>
		/// Not used in this version
		/// </summary>
		/// <returns>?</returns>
		public override ObjectDraw Draw ()
		{
			throw new Exception ("The method or operation is not implemented.");
		}

		/// <summary>
		/// Decompiles a byte array representation of this object into it's appropriate attributes
		/// </summary>
		/// <param name="rawdata">the byte array</param>
		public override void Decompile (byte[] rawdata)
		{
			base.Decompile (rawdata);

			// The int32 at byte 2 is the record size, which later bounds the sub-record loop.
			this.recordSize = BitConverter.ToInt32 (rawdata, 2);
			this.suffix = (char) rawdata[6];
			this.runwayNumber = (RunwayNumber) rawdata[7];

			// Byte 8 packs three fields: bits 0-3 are the approach type, bits 4-6 the designator,
			// and bit 7 the GPS overlay flag.
			int temp = BitMath.Unpack (rawdata[8], 0, 3);
			this.approachType = (ApproachType) temp;

			temp = BitMath.Unpack (rawdata[8], 4, 6);
			this.runwayDesignator = (RunwayDesignator) temp;

			this.gpsOverlay = this.flags.Get (rawdata[8], 7);

			// Set the name using 'friendly' values
			string rd = this.runwayDesignator.ToString ();
			if (rd == "NONE")
				rd = string.Empty;
			this.name = this.runwayNumber.ToString () + rd + ": " + this.approachType.ToString ();

			// These counts are only read for display. The loop below is driven by the sub-record
			// headers, not by these counts.
			this.transitionCount = rawdata[9];
			this.approachLegCount = rawdata[10];
			this.missedApproachLegCount = rawdata[11];

			temp = BitConverter.ToInt32 (rawdata, 12);

			// first 5 bits are the type
			this.fixType = (FixType) BitMath.Unpack (temp, 0, 4);

			// last 27 bits are the ident
			this.fixIdent.Bgl = BitMath.Unpack (temp, 5, 31);

			// The int32 at byte 16 packs the region in bits 0-10 and the airport ident in bits
			// 11-31.
			this.fixRegion.Bgl = (int) BitMath.Unpack (BitConverter.ToInt32 (rawdata, 16), 0, 10);
			this.airportICAO.Bgl = BitMath.Unpack (BitConverter.ToInt32 (rawdata, 16), 11, 31);

			this.altitude.Meters = BitConverter.ToSingle (rawdata, 20);
			this.heading = BitConverter.ToSingle (rawdata, 24);
			this.missedAltitude.Meters = BitConverter.ToSingle (rawdata, 28);

			// Sub-records start after the fixed 32-byte header and are read until the position
			// reaches recordSize. Each begins with a 6-byte header: an int16 id and an int32 size.
			int localPointer = 32;
			int localEnd = this.recordSize;
			while (localPointer < localEnd)
			{
				int subRecordId = BitConverter.ToInt16 (rawdata, localPointer);
				int subRecordSize = BitConverter.ToInt32 (rawdata, localPointer + 2);
				localPointer += 6;
				// An unrecognised id is skipped by its size; a size below 6 leaves the position just
				// past the header.
				switch (subRecordId)
				{
					case 0x2D:
						localPointer = analyzeApproachLegs (rawdata, localPointer);
						break;

					case 0x2E:
						localPointer = analyzeMissedApproachLegs (rawdata, localPointer);
						break;

					case 0x2C:
						// The transition is passed its full sub-record, header included, so the
						// position goes back 6 bytes and then advances by the whole size.
						localPointer = analyzeTransitions (rawdata, localPointer - 6, subRecordSize);
						break;

					default:
						localPointer += Math.Max (subRecordSize - 6, 0);
						break;
				}
			}
		}

		private int analyzeTransitions (byte[] rawdata, int localPointer, int subRecordSize)
		{
			SceneryBase child = SceneryFile.ObjectFactory.New (SceneryObjectType.Transition, "", ByteArray.Get (rawdata, localPointer, subRecordSize), this.offset + localPointer, this);

			this.items.Add (child);

			localPointer += subRecordSize;

			return localPointer;
		}

		private int analyzeMissedApproachLegs (byte[] rawdata, int localPointer)
		{
			// A leg list starts with an int16 count, followed by fixed 44-byte legs. For example,
			// 3 legs take 2 + 132 = 134 bytes.
			int count = BitConverter.ToInt16 (rawdata, localPointer);
			localPointer += 2;

			for (int i = 0; i < count; i++)
			{
				SceneryBase child = SceneryFile.ObjectFactory.New (SceneryObjectType.MissedApproachLeg, "", ByteArray.Get (rawdata, localPointer, 44), this.offset + localPointer, this);
				this.items.Add (child);
				localPointer = localPointer + 44;
			}
			return localPointer;
		}

		private int analyzeApproachLegs (byte[] rawdata, int localPointer)
		{
			int count = BitConverter.ToInt16 (rawdata, localPointer);
			localPointer += 2;

			for (int i = 0; i < count; i++)
			{
				SceneryBase child = SceneryFile.ObjectFactory.New (SceneryObjectType.ApproachLeg, "", ByteArray.Get (rawdata, localPointer, 44), this.offset + localPointer, this);
				this.items.Add (child);
				localPointer = localPointer + 44;
			}
			return localPointer;
		}

		/// <summary>
		/// The Region ISO code as stored in the Approach Record
		/// </summary>
		[Category("Location")]
		public string Region
		{
			get { return this.fixRegion.ID; }
			set { this.fixRegion.ID = value; }
		}

		/// <summary>
		/// returns a ICAO string
		/// </summary>
		/// <remarks>
		/// You cannot change the ICAO identifier here.  To change the ICAO airport identifier, edit the ICAO property of the parent Airport object
		/// </remarks>
		[Category("Location")]
		public string AirportID
		{
			get { return this.airportICAO.ID; }
		}

		[Category("Description")]
		public double Altitude
		{
			get { return this.altitude.Value; }
			set { this.altitude.Value = value; }
		}

		[Category("Description")]
		public double Heading
		{
			get { return this.heading; }
			set { this.heading = value; }
		}

		[Category("Description")]
		public double MissedAltitude
		{
			get { return this.missedAltitude.Value; }
			set { this.missedAltitude.Value = value; }
		}

		[Category("Description")]
		public FixType FixType
		{
			get { return this.fixType; }
			set { this.fixType = value; }
		}

		[Category("Description")]
		public string FixIdent
		{
			get { return this.fixIdent.ID; }
			set { this.fixIdent.ID = value; }
		}

		[Category("Description")]
		public RunwayNumber RunwayNumber
		{
			get { return this.runwayNumber; }
			set { this.runwayNumber = value; }
		}

		[Category("Description")]
		public ApproachType ApproachType
		{
			get { return this.approachType; }
			set { this.approachType = value; }
		}

		[Category("Description")]
		public char Suffix
		{
			get { return this.suffix; }
			set { this.suffix = value; }
		}

		[Category("Description")]
		public bool GpsOverlay
		{
			get { return this.gpsOverlay; }
			set { this.gpsOverlay = value; }
		}

		/// <summary>
		/// The counts come from the header bytes and are not updated when child items are added or
		/// removed.
		/// </summary>
		[Category("Counts")]
		public int Transitions
		{
			get { return this.transitionCount; }
		}

		[Category("Counts")]
		public int ApproachLegs
		{
			get { return this.approachLegCount; }
		}

		[Category("Counts")]
		public int MissedApproachLegs
		{
			get { return this.missedApproachLegCount; }
		}
	}
}
