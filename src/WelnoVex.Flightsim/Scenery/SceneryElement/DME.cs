using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class DME : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase
	{
		/// <summary>
		/// Filled from the float at offset 20 and written with its own Format as the last
		/// attribute, range.
		/// </summary>
		FSDistance range = new FSDistance();

		#region Construction

		public DME(string objectName, byte[] rawdata, int offset, WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase parent) 
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			// An array of one byte or none gives a DME whose fields keep their defaults.
			if (rawdata.Length > 1) Decompile(rawdata);

		}

		void constructor(string objectName)
		{
			type = WelnoVex.Flightsim.Enumerations.SceneryObjectType.DME;
			Constructor(objectName);
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}
		#endregion

		#region FSDK Generator
		public override string Code(WelnoVex.Flightsim.Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			WelnoVex.Flightsim.Common.XmlCode code = new XmlCode();
			code.OpenElement("Dme");
			if (fileType == WelnoVex.Flightsim.Scenery.SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("lat", latitude.Value, false);
			code.Attribute("lon", longitude.Value, false);
			code.Attribute("alt", altitude.Value, altitude.Format, false);
			code.CloseElement("range", range.Value, range.Format);
			return code.Output;
		}
		
		#endregion

		#region BGL De-Compiler
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			// The record keeps its 6-byte header and an unused word: longitude at 8, then latitude
			// at 12, altitude at 16 and the range as a 4-byte float at 20, 24 bytes in all.
			longitude.Bgl = BitConverter.ToInt32(rawdata, 8);
			latitude.Bgl = BitConverter.ToInt32(rawdata, 12);
			altitude.Bgl = BitConverter.ToInt32(rawdata ,16);
			range.Bgl = BitConverter.ToSingle(rawdata, 20);
		}
		#endregion
	}
}
