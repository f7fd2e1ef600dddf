using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	public class Ndb : SceneryBase
	{
		#region Fields

		NDBType ndbType;
		/// <summary>
		/// Stored as an integer and shown divided by 1000, so 350000 appears as 350.00.
		/// </summary>
		int frequency;
		bool onAirport;
		FSDistance range = new FSDistance();
		FSMagVar magvar = new FSMagVar();
		FSIdent ndbIdent = new FSIdent(true);
		FSRegion regionIdent = new FSRegion();
		FSIdent airportIdent = new FSIdent(false);
		string ndbName = string.Empty;
		#endregion

		public Ndb(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);

			if(rawdata.Length > 1)
			{
				Decompile(rawdata);
			}
		}

		/// <summary>
		/// Class's default initializing routine goes here.
		/// </summary>
		/// <param name="objectName"></param>
		private void constructor(string objectName)
		{
			this.type = SceneryObjectType.Ndb;

			if(objectName != string.Empty)
			{
				this.name = objectName;
			}
			else
			{
				this.name = this.type.ToString ();
			}
			this.compiler = FSCompiler.BGLComp;
			this.canCompile = true;	/* Always allow this object to generate BGL source code */
			this.loadChildren ();
		}

		protected override void loadChildren()
		{
			base.loadChildren ();
			// VisualModel is the child type this beacon accepts, with bounds 0 and 1 passed to
			// MetaDataFactory.
			this.children.Add(
				MetaDataFactory.New(SceneryObjectType.VisualModel, 0, 1));
			this.treeOrder = "VisualModel";
		}

		/// <summary>
		/// Unlike Tower, every entry in items is nested inside the element, in list order.
		/// </summary>
		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode ndbcode = new XmlCode (false);
			ndbcode.OpenElement("Ndb");
			if (fileType == FileType.SDE)
				ndbcode.Include(base.Code(compileVersion, fileType));
			ndbcode.Attribute("lat", latitude.Decimal, false);
			ndbcode.Attribute ("lon", longitude.Decimal, false);
			ndbcode.Attribute("alt", this.altitude.Value, this.altitude.Format, false);
			ndbcode.Attribute("type", this.ndbType.ToString(), false);
			// The 0000.00 format pads and rounds the scaled value: 415500 becomes 0415.50.
			ndbcode.Attribute("frequency", this.frequency / 1000.0, "0000.00", false);
			ndbcode.Attribute("range", this.range.Value, this.range.Format, true);
			ndbcode.Attribute("magvar", this.magvar.Degrees, false);
			ndbcode.Attribute("region", this.Region, true);
			ndbcode.Attribute("ident", this.ndbIdent.ID, false);
			ndbcode.CloseAttribute("name", this.ndbName);
			foreach(SceneryBase bglObj in this.items)
			{
				ndbcode.Include(bglObj.Code(compileVersion, fileType));
			}

			ndbcode.CloseElement("Ndb");
			return ndbcode.Output;
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			// The offset log mirrors the reads below: a 2-byte id, a 4-byte size and a 2-byte
			// type, followed by 4-byte fields up to offset 36.
			this.addOffset("id", 0, DataType.Word);
			this.addOffset("size", 2, DataType.DWord);
			this.addOffset("type", 6, DataType.Word);
			this.addOffset("frequency", 8, DataType.DWord);
			this.addOffset("longitude", 12, DataType.DWord);
			this.addOffset("latitude", 16, DataType.DWord);
			this.addOffset("altitude", 20, DataType.DWord);
			this.addOffset("range", 24, DataType.Float);
			this.addOffset("magVar", 28, DataType.Float);
			this.addOffset("ident", 32, DataType.DWord);
			// Region and airport ident share the dword at 36, with region in bits 0 to 10 and
			// airport in bits 11 to 31.
			this.addOffset("region", 36, DataType.PackedDWord, 0, 10);
			this.addOffset("airportIdent", 36, DataType.PackedDWord, 11, 31);

			short id = BitConverter.ToInt16(rawdata, 0);
			int size = BitConverter.ToInt32(rawdata, 2);
			this.ndbType = (NDBType)BitConverter.ToInt16(rawdata, 6);
			this.frequency = BitConverter.ToInt32(rawdata, 8);
			this.longitude.Bgl = BitConverter.ToInt32(rawdata, 12);
			this.latitude.Bgl = BitConverter.ToInt32(rawdata, 16);
			this.altitude.Bgl = BitConverter.ToInt32(rawdata, 20);
			this.range.Bgl = BitConverter.ToSingle(rawdata, 24);
			this.magvar.Bgl = BitConverter.ToSingle(rawdata, 28);
			this.ndbIdent.Bgl = BitConverter.ToUInt32(rawdata, 32);
			uint packed = BitConverter.ToUInt32(rawdata, 36);
			this.regionIdent.Bgl = (int)BitMath.Unpack(packed, 0, 10);
			this.airportIdent.Bgl = BitMath.Unpack(packed, 11, 31);

			// A name subrecord is recognised only when the word at offset 40 equals 25. The buffer
			// must have at least 42 bytes for this test, or BitConverter throws.
			if(BitConverter.ToUInt16(rawdata,40) == 25)
			{
				this.addOffset("nameId", 40, DataType.Word);
				this.addOffset("nameSize", 42, DataType.DWord);
				// The subrecord size includes its 2-byte id and 4-byte size, so subtracting 6
				// leaves the name bytes: a size of 14 gives 8 bytes.
				int nameLength = BitConverter.ToInt32(rawdata, 42) - 6;
				this.addOffset("name", 46, 
					DataType.String, ByteArray.Get(rawdata, 46, nameLength));

				// BitConverter.ToString returns hex pairs joined by hyphens, which
				// FSConvert.ConvertBitString then turns into the stored name.
				this.ndbName = BitConverter.ToString(rawdata, 46, nameLength);
				this.ndbName = FSConvert.ConvertBitString(ndbName, true);
				// The display name is rebuilt from the ident and decoded name, replacing the name
				// set by the constructor.
				this.name = "NDB " + this.ndbIdent.ID + " " + ndbName;

			}
		}

		#region Poperties

		[System.ComponentModel.Category("Description")]
		public NDBType NdbType
		{
			get{return ndbType;}
			set{ndbType = value;}
		}

		[System.ComponentModel.Category("Description")]
		public double Frequency
		{
			// The setter rounds to the nearest thousandth, so 415.5 is stored as 415500.
			get{return frequency / 1000.0 ;}
			set{ frequency = (int)Math.Round(value * 1000) ;}
		}

		[System.ComponentModel.Category
			 ("Location")]
		public string Longitude
		{
			get{ return this.longitude.Value;}
			set{ this.longitude.Value = value;}
		}

		[System.ComponentModel.Category
		 ("Location")]
		public string Latitude
		{
			get{ return this.latitude.Value;}
			set{ this.latitude.Value = value;}
		}


		[System.ComponentModel.Category
			 ("Location")]
		public double Altitude
		{
			get{ return this.altitude.Value;}
			set{ this.altitude.Value = value;}
		}

		[System.ComponentModel.Category("Description")]
		public double Range
		{
			get{return range.Value;}
			set{range.Value = value;}
		}

		[System.ComponentModel.Category
			 ("Location")]
		public double MagVar
		{
			get{ return this.magvar.Degrees;}
			set{ this.magvar.Degrees = value;}
		}

		[System.ComponentModel.Category("Description")]
		public string Ident
		{
			get{return ndbIdent.ID;}
			set{ ndbIdent.ID = value;}
		}


		[System.ComponentModel.Category("Description")]
		public string Region
		{
			get{return regionIdent.ID;}
			set{ regionIdent.ID = value;}
		}

		/// <summary>
		/// Associated airport by Ident. If no associated airport,
		/// <c>airportID</c> is blank.
		/// </summary>
		[System.ComponentModel.Category("Location")]
		public string Airport
		{
			get{return this.airportIdent.ID;}
		}

		/// <summary>
		/// If available, type and identification of navigational aid.
		/// </summary>
		[System.ComponentModel.Category("Description")]
		public string NdbName
		{
			get{return ndbName;}
			set{ndbName = value;}
		}

		[System.ComponentModel.Browsable(false)]
		public bool OnAirport
		{
			get { return onAirport; }
			set { onAirport= value; }
		}

		#endregion
	}
}
