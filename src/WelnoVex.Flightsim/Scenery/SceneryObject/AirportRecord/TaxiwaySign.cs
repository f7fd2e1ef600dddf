using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Enumerations;


namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	/// <summary>
	/// Summary description for TaxiwaySign.
	/// </summary>
	[Serializable]
	public class TaxiwaySign : SceneryBase
	{
		#region Fields
		string label = string.Empty;
		TaxiSignSize size;
		TaxiSignJustification justification;
		float latOffset;
		float lonOffset;
		bool onAirport;
		double arpOffset = 0;
		ImageComplexity imageComplexity;
		FSIdent airportIdent = new FSIdent(false);

		#endregion

		public TaxiwaySign(string objectName, byte[] rawdata, 
			int offset, SceneryBase parent)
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
			this.type = SceneryObjectType.TaxiwaySign;

			// An empty name falls back to the type name, "TaxiwaySign".
			if(objectName != string.Empty)
			{
				this.name = objectName;
			}
			else
			{
				this.name = this.type.ToString ();
			}
			this.compiler = FSCompiler.BGLComp;
		}

		/// <summary>
		/// Override <c>SceneryBase.Code</c> method.
		/// </summary>
		/// <param name="compileVersion"></param>
		/// <returns></returns>
		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode xmltaxisign = new XmlCode (false);
			xmltaxisign.OpenElement ("TaxiwaySign");
			if (fileType == FileType.SDE)
				xmltaxisign.Include(base.Code(compileVersion, fileType));
			xmltaxisign.Attribute("lat", this.latitude.Value, false);
			xmltaxisign.Attribute ("lon", this.longitude.Value, false);
			xmltaxisign.Attribute ("heading", this.heading, false);
			// Angle brackets are escaped in the written text only, the stored label keeps them.
			// Ampersands are not escaped.
			xmltaxisign.Attribute ("label", this.label.Replace("<", "&lt;").Replace(">", "&gt;"), false);
			// Size and justification are written as their enum member names, not as numbers.
			xmltaxisign.Attribute ("size", this.size.ToString (), false);
			xmltaxisign.CloseElement ("justification", this.justification.ToString());
			return xmltaxisign.Output;
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		
		/// <summary>
		/// Reads the sign layout: float east offset at 0, float north offset at 4, 16-bit heading
		/// at 8, size byte at 10 and justification byte at 11. The label bytes start at 12. The
		/// caller supplies the reference point and the already-decoded label text.
		/// </summary>
		public void signDecompile(byte[] rawdata, 
			FSLatitude refLatitude, FSLongitude refLongitude, string text)
		{
			base.Decompile(rawdata);

			this.lonOffset = System.BitConverter.ToSingle(rawdata, 0);
			this.latOffset = System.BitConverter.ToSingle(rawdata, 4);
			// Divides by 111130.56 metres per degree of latitude: an offset of 1111.3 m adds about
			// 0.01 degree.
			this.latitude.Decimal = refLatitude.Decimal + (latOffset / 111130.55555555556);
			// This uses the latitude computed on the line above, so the order matters. Metres per
			// degree of longitude shrink with cos(latitude): at 60 degrees cos is 0.5, so 1113.19
			// m adds about 0.02 degree.
			this.longitude.Decimal = refLongitude.Decimal + 
				(lonOffset / (111319.44444444444 * Math.Cos (FSConvert.DegreesToRadians (this.latitude.Decimal))));
			// Heading is a fraction of a full turn out of 65536: 16384 gives 90, and 100 gives
			// about 0.55.
			this.heading = BitConverter.ToUInt16(rawdata, 8) * 360.0 / 65536;
			this.size = (TaxiSignSize) rawdata[10];
			// The justification byte is clamped into 1..2, so 0 becomes 1 and any value above 2
			// becomes 2 before the enum cast.
			int just = rawdata[11];
			if(just < 1) just = 1;
			if(just > 2) just = 2;
			this.justification = (TaxiSignJustification)just;
			// The label comes from the text argument, not from the bytes. The bytes from offset 12
			// to the end are only recorded as the "label" offset entry.
			this.label = text;
			this.addOffset("label", 12, DataType.String, 
				ByteArray.Get(rawdata, 12, rawdata.Length - 12));
			this.name = "Taxiway Sign  " + label;
		}

		#region General Methods

		/// <summary>
		/// Calculates distance to the given location
		/// </summary>
		/// <param name="origin"></param>
		/// <returns></returns>
		public double Distance(FSPoint origin)
		{
			// Builds a point from this sign's decimal position and leaves the distance calculation
			// to FSMath.Distance.
			FSPoint end = new FSPoint();
				 end.Latitude.Decimal = this.latitude.Decimal;
				 end.Longitude.Decimal = this.longitude.Decimal;
			

			double distance = FSMath.Distance(origin, end);
			return distance;
		}

		private double convertBiasLat (double latitude, double biasLat)
		{
			double  lat1m = biasLat * 90.0 / 40000700;
			return latitude + lat1m;
		}
		
		private double convertBiasLon (double latitude, double longitude, double biasLon)
		{
			double radLat = latitude * Math.PI / 180;
			double lon1m = biasLon * 90.0 / 40000700;
			return longitude + lon1m / Math.Cos (radLat);
		}
		#endregion

		#region Properties

		[System.ComponentModel.Browsable(false)]
		public double DecimalLat
		{
			get
			{
				// The absolute value drops the hemisphere sign, so -33.9 and 33.9 both give 33.9.
				return Math.Abs(this.latitude.Decimal);
			}
		}


		[System.ComponentModel.Browsable (false)]
		public double DecimalLon
		{
			get
			{
				return Math.Abs(this.longitude.Decimal);
			}
		}


		/// <summary>
		/// Image complexity is not used for this object.
		/// </summary>
		[System.ComponentModel.ReadOnly (true)]
		[System.ComponentModel.Category("Description")]
		public ImageComplexity Complexity
		{
			get{ return this.imageComplexity;}
			set{ this.imageComplexity = value;}
		}

		[System.ComponentModel.Browsable (false)]
		[System.ComponentModel.Category ("Debug")]		
		public double ARPOffset
		{
			get{ return this.arpOffset;}
			set{ this.arpOffset = value;}
		}


		[System.ComponentModel.Category ("Debug")]
		[System.ComponentModel.ReadOnly (true)]
		[System.ComponentModel.Browsable(false)]
		public bool OnAirport
		{
			get{ return this.onAirport;}
			set{ this.onAirport = value;}
		}

		[System.ComponentModel.Category ("Debug")]
		public float LatOffset
		{
			get{ return this.latOffset;}
			set{ this.latOffset = value;}
		}


		[System.ComponentModel.Category ("Debug")]
		public float LonOffset
		{
			get{ return this.lonOffset;}
			set{ this.lonOffset = value;}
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
		public string Longitude
		{
			get{ return this.longitude.Value;}
			set{ this.longitude.Value = value;}
		}

		[System.ComponentModel.Category
			 ("Location")]
		public double Heading
		{
			get{ return this.heading;}
			set{ this.heading = value;}
		}


		[System.ComponentModel.Category("Description")]
		public TaxiSignSize Size
		{
			get{ return this.size;}
			set{ this.size = value;}
		}

		[System.ComponentModel.Category("Description")]
		public TaxiSignJustification Justification
		{
			get{ return this.justification;}
			set{ this.justification = value;}
		}


		[System.ComponentModel.Category("Description")]
		public string Label
		{
			get{ return this.label;}
			set{ this.label = value;}
		}


		#endregion
	}
}
