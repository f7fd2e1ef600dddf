using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class Line : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase
	{

		#region Construction

		public Line(string objectName, byte[] rawdata, int offset, WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase parent) 
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			// When rawdata has one byte or fewer, the coordinates are left at their defaults.
			if (rawdata.Length > 1) Decompile(rawdata);

		}

		void constructor(string objectName)
		{
			type = WelnoVex.Flightsim.Enumerations.SceneryObjectType.Line;
			Constructor(objectName);
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}
		#endregion

		#region FSDK Generator
		public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			WelnoVex.Flightsim.Common.XmlCode code = new XmlCode();
			code.OpenElement("Line");
			if (fileType == WelnoVex.Flightsim.Scenery.SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("lat", latitude.Value);
			// Longitude is the last attribute and goes through CloseElement, which ends the Line
			// element.
			code.CloseElement("lon", longitude.Value);
			return code.Output;
		}

		#endregion

		#region Drawing
		public override WelnoVex.Flightsim.Scenery.SceneryObject.ObjectDraw Draw()
		{
			return base.Draw ();
		}
		#endregion

		#region BGL De-Compiler
		/// <summary>
		/// The record needs at least 10 bytes. Latitude sits at offset 2 and longitude at 6, which
		/// is the reverse of the order in GlideSlope.
		/// </summary>
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			latitude.Bgl = BitConverter.ToInt32(rawdata, 2);
			longitude.Bgl = BitConverter.ToInt32(rawdata, 6);
		}

		#endregion

		#region Get / Set

		[CategoryAttribute("Description")]
		public string Latitude {get {return latitude.Value;} set {latitude.Value = value;} }
		[CategoryAttribute("Description")]
		public string Longitude {get {return longitude.Value;} set {longitude.Value = value;} }

		#endregion
	}


}
