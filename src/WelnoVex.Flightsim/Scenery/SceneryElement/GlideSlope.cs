using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class GlideSlope : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase
	{
		/// <summary>
		/// Range from the record, converted through FSDistance's Bgl setter and written out with
		/// its Format.
		/// </summary>
		FSDistance range = new FSDistance();
		float pitch;

		#region Construction

		/// <summary>
		/// A rawdata of zero or one byte skips decoding, which leaves position, range and pitch at
		/// their defaults.
		/// </summary>
		public GlideSlope(string objectName, byte[] rawdata, int offset, WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase parent) 
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) Decompile(rawdata);

		}

		/// <summary>
		/// The type is assigned before Constructor(objectName) runs, so the base setup sees
		/// SceneryObjectType.GlideSlope.
		/// </summary>
		void constructor(string objectName)
		{
			type = WelnoVex.Flightsim.Enumerations.SceneryObjectType.GlideSlope;
			Constructor(objectName);
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}
		#endregion

		#region FSDK Generator
		public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			WelnoVex.Flightsim.Common.XmlCode code = new XmlCode();
			code.OpenElement("GlideSlope");
			// Base attributes are included only for SDE output.
			if (fileType == WelnoVex.Flightsim.Scenery.SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("lat", latitude.Value);
			code.Attribute("lon", longitude.Value);
			code.Attribute("alt", altitude.Value, altitude.Format);
			code.Attribute("pitch", pitch);
			// Range goes through CloseElement instead of Attribute and ends the element, so it has
			// to stay the last value written.
			code.CloseElement("range", range.Value, range.Format);
			return code.Output;
		}
		
		#endregion

		#region Drawing
		public override WelnoVex.Flightsim.Scenery.SceneryObject.ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		#endregion

		#region BGL De-Compiler
		/// <summary>
		/// The record must be at least 28 bytes long, because the last float is read at offset 24.
		/// </summary>
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			// Longitude comes before latitude in this record.
			longitude.Bgl = BitConverter.ToInt32(rawdata, 8);
			latitude.Bgl = BitConverter.ToInt32(rawdata, 12);
			altitude.Bgl = BitConverter.ToInt32(rawdata ,16);
			range.Bgl = BitConverter.ToSingle(rawdata, 20);
			pitch = BitConverter.ToSingle(rawdata, 24);
		}
		#endregion

		#region Get / Set

		[CategoryAttribute("Data")]
		public string Latitude {get {return latitude.Value;} set {latitude.Value = value;} }
		[CategoryAttribute("Data")]
		public string Longitude {get {return longitude.Value;} set {longitude.Value = value;} }
		[CategoryAttribute("Data")]
		public double Altitude {get {return altitude.Value;} set {altitude.Value = value;} }
		[CategoryAttribute("Data")]
		public double Range { get { return range.Value; } set { range.Value = value; } }
		[CategoryAttribute("Data")]
		public float Pitch { get { return pitch; } set { pitch = value; } }

		#endregion
	}
}
