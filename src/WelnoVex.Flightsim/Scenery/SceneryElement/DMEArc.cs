using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class DMEArc : SceneryBase
	{
		public DMEArc(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;

			constructor(objectName);

			// An array of zero or one bytes yields an element with default values, while a null
			// array throws here.
			if(rawdata.Length>1) Decompile(rawdata);
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.DmeArc;
			Constructor(objectName);

			compiler = FSCompiler.BGLComp;
		}

		/*------------------------------------------------------------------------------------------------*/	
		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode xml = new XmlCode(false);
			xml.OpenElement("DmeArc");
			if(fileType==FileType.SDE) xml.Include(base.Code(compileVersion, fileType));

			xml.Attribute("radial", radial, false);
			// Distance is emitted through its own Value and Format pair rather than as raw meters.
			xml.Attribute("distance", distance.Value, distance.Format, false);
			xml.Attribute("dmeRegion", region.ID, false);
			xml.CloseElement("dmeIdent", ident.ID);
			
			return xml.Output;
		}

		/*------------------------------------------------------------------------------------------------*/
		public override ObjectDraw Draw()
		{
			return base.Draw();
		}
	
	/*------------------------------------------------------------------------------------------------*/
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);

			// The DME ident uses a shifted FSIdent, so its decoder drops the low 5 bits first. The
			// airport code below is already taken from bits 11 to 31, so it goes into an unshifted
			// FSIdent.
			ident.Bgl = BitConverter.ToUInt32(rawdata, 0); 
			uint t = BitConverter.ToUInt32(rawdata, 4);
			int regionCode = (int)BitMath.Unpack(t, 0, 10);
			uint airportCode = BitMath.Unpack(t, 11, 31);
			// The radial is stored as a 32-bit integer and widened into the float field.
			radial = BitConverter.ToInt32(rawdata, 8);
			distance.Meters = BitConverter.ToSingle(rawdata, 12);

			region.Bgl = regionCode;
			airportIdent.Bgl = airportCode;
		}
		/*************************************************************************************************
		 *  PROPERTIES
		 *************************************************************************************************/ 
		[Category("Description")]
		public string Ident
		{
			get {return ident.ID;} 
			set {ident.ID = value;}
		}

		[Category("Location")]
		public string AirportIdent
		{
			get{return airportIdent.ID;}
			set{airportIdent.ID = value;}
		}

		[Category("Location")]
		public string Region
		{
			get{return region.ID;}
			set{region.ID = value;}
		}

		[Category("Description")]
		public float Radial 
		{
			get {return radial;}
			set {radial = value;}
		}

		[Category("Description")]
		public double Distance 
		{
			get {return distance.Value;}
			set {distance.Value = value;}
		}

		float radial;
		FSIdent ident = new FSIdent(true);
		FSRegion region = new FSRegion();
		FSIdent airportIdent = new FSIdent(false);
		FSDistance distance = new FSDistance();
	}
}
