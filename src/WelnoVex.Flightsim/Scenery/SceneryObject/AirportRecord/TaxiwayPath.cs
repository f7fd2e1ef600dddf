using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	[Serializable]
	public class TaxiwayPath : SceneryBase
	{
		enum PathType { TAXI = 1, RUNWAY, PARKING, PATH, CLOSED, VEHICLE }
		enum EdgeType { NONE, SOLID, DASHED, SOLID_DASHED }

		PathType pathType = PathType.TAXI;
		int start;
		int end;
		bool drawSurface;
		bool drawDetail;
		bool centerLine;
		bool centerLineLighted;
		EdgeType leftEdge;
		bool leftEdgeLighted;
		EdgeType rightEdge;
		bool rightEdgeLighted;
		RunwaySurface surface;
		RunwayNumber runwayNumber;
		RunwayDesignator runwayDesignator;
		int nameIndex;
		FSDimension width = new FSDimension();
		float weightLimit;
		
		#region Constructor
		public TaxiwayPath(string objectName, byte[] rawdata, int offset, SceneryBase parent) : base()
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName) ;
			if (rawdata.Length > 1) Decompile(rawdata);
		}

		void constructor(string objectName)
		{
			type = SceneryObjectType.TaxiwayPath;
			if (objectName != string.Empty) name = objectName;
			else name= type.ToString();
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}

		#endregion

		
		#region Compiler
		public override string Code(FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			XmlCode code = new XmlCode();
			code.OpenElement("TaxiwayPath");
			if (fileType == WelnoVex.Flightsim.Scenery.SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("type", pathType.ToString(), false);
			code.Attribute("start", start, false);
			code.Attribute("end", end, false);
			code.Attribute("width", width.Value, width.Format, false);
			code.Attribute("weightLimit", (int)weightLimit, false);
			code.Attribute("surface", surface.ToString(), false);
			code.Attribute("drawSurface", drawSurface, false);
			code.Attribute("drawDetail", drawDetail, false);
			code.Attribute("centerLine", centerLine, false);
			code.Attribute("centerLineLighted", centerLineLighted, false);
			code.Attribute("leftEdge", leftEdge.ToString(), false);
			code.Attribute("leftEdgeLighted", leftEdgeLighted, false);
			code.Attribute("rightEdge", rightEdge.ToString(), false);
			code.Attribute("rightEdgeLighted", rightEdgeLighted, false);
			// A runway path names its runway; every other path names its taxiway by index.
			if (pathType == PathType.RUNWAY)
			{
				// numbered runways drop the leading character of the enumeration name
				if (runwayNumber < RunwayNumber.NORTH)
					code.Attribute("number", runwayNumber.ToString().Substring(1), false);
				else
					code.Attribute("number", runwayNumber.ToString(), false);
				code.CloseElement("designator", runwayDesignator.ToString());
			}
			else
			{
				code.CloseElement("name", nameIndex);
			}
			return code.Output;
		}
		#endregion

		#region Decompiler
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			Flags flag = new Flags();
			start = BitConverter.ToInt16(rawdata, 0);
			// Bits 0 to 11 hold the end point (the parking index for a parking path), bits 12 to
			// 15 the runway designator.
			int t = BitConverter.ToUInt16(rawdata, 2);
			end = (int)BitMath.Unpack(t, 0, 11);
			runwayDesignator = (RunwayDesignator)BitMath.Unpack(t, 12, 15);
			// Byte 4: path type in bits 0 to 3, draw surface in bit 5 and draw detail in bit 6.
			pathType = (PathType)BitMath.Unpack(rawdata[4], 0, 3);
			drawSurface = flag.Get(rawdata[4], 5);
			drawDetail = flag.Get(rawdata[4], 6);
			// Byte 5 is the runway number for a runway path and the taxiway name index otherwise.
			runwayNumber = (RunwayNumber)rawdata[5];
			nameIndex = rawdata[5];
			// Byte 6: center line and its light in bits 0 and 1, then each edge as two bits of
			// type followed by a light bit.
			centerLine = flag.Get(rawdata[6], 0);
			centerLineLighted = flag.Get(rawdata[6], 1);
			leftEdge = (EdgeType)BitMath.Unpack(rawdata[6], 2, 3);
			leftEdgeLighted = flag.Get(rawdata[6], 4);
			rightEdge = (EdgeType)BitMath.Unpack(rawdata[6], 5, 6);
			rightEdgeLighted = flag.Get(rawdata[6], 7);
			surface = (RunwaySurface)rawdata[7];
			width.Meters = BitConverter.ToSingle(rawdata, 8);
			weightLimit = BitConverter.ToSingle(rawdata, 12);
		}
		#endregion

	}
}
