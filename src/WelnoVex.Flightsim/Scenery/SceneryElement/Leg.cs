using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	/// <summary>
	/// One 44-byte leg of an approach, missed approach or transition. The object type says which
	/// list the leg belongs to; the leg type is kept apart from it.
	/// </summary>
	public class Leg : SceneryBase
	{
		#region Variables
		private enum LegType { AF = 1, CA, CD, CF, CI, CR, DF, FA, FC, FD, FM, HA, HF, HM, IF, PI, RF, TF, VA, VD, VI, VM, VR }

		/// <summary>
		/// Codes 1 to 4 of the altitude descriptor and of the turn direction; 0 writes nothing.
		/// </summary>
		private static string[] altitudeDescriptors = { "", "A", "+", "-", "B" };
		private static string[] turnDirections = { "", "L", "R", "E" };

		private LegType legType;
		private int altitudeDescriptor;
		private int turnDirection;
		private bool trueCourse;
		private bool isTime;
		private bool flyOver;

		private FixType fixType;
		private FSIdent fixIdent = new FSIdent(false);
		private FSRegion fixRegion = new FSRegion();
		private FixType recommendedType;
		private FSIdent recommendedIdent = new FSIdent(false);
		private FSRegion recommendedRegion = new FSRegion();

		private float theta;
		private FSDistance rho = new FSDistance();
		private float course;
		private FSDistance distance = new FSDistance();
		private float time;
		private FSAltitude altitude1 = new FSAltitude();
		private FSAltitude altitude2 = new FSAltitude();
		#endregion

		#region Constructors
		public Leg(string objectName, SceneryObjectType objectType, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName, objectType);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName, SceneryObjectType objectType)
		{
			type = objectType;
			Constructor(objectName);
			compiler = FSCompiler.BGLComp;
		}
		#endregion

		#region Overrides
		/// <summary>
		/// Writes only the Leg element; the parent wraps the legs in their list element. A fix or
		/// recommended fix of type 0 is left out with its ident and region.
		/// </summary>
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode xml = new XmlCode(false);
			xml.OpenElement("Leg");
			if(fileType == FileType.SDE){xml.Include(base.Code(compileVersion,fileType));}
			xml.Attribute("type",legType.ToString(),false);
			if(fixType != 0)
			{
				xml.Attribute("fixType",fixType.ToString(),false);
				xml.Attribute("fixRegion",fixRegion.ID,true);
				xml.Attribute("fixIdent",fixIdent.ID,true);
			}
			xml.Attribute("flyOver",flyOver,false);
			xml.Attribute("turnDirection",turnDirections[turnDirection],true);
			if(recommendedType != 0)
			{
				xml.Attribute("recommendedType",recommendedType.ToString(),false);
				xml.Attribute("recommendedRegion",recommendedRegion.ID,true);
				xml.Attribute("recommendedIdent",recommendedIdent.ID,true);
			}
			xml.Attribute("theta",theta,false);
			xml.Attribute("rho",rho.Value,rho.Format,false);
			// Bit 8 of the flags chooses a true or a magnetic course, bit 9 a time or a distance.
			if(trueCourse){xml.Attribute("trueCourse",course,false);}
			else{xml.Attribute("magneticCourse",course,false);}
			if(isTime){xml.Attribute("time",time,false);}
			else{xml.Attribute("distance",distance.Value,distance.Format,false);}
			xml.Attribute("altitudeDescriptor",altitudeDescriptor < altitudeDescriptors.Length ? altitudeDescriptors[altitudeDescriptor] : "",true);
			xml.Attribute("altitude1",altitude1.Value,altitude1.Format,false);
			xml.CloseElement("altitude2",altitude2.Value,altitude2.Format);
			return xml.Output;
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			legType = (LegType)rawdata[0];
			altitudeDescriptor = rawdata[1];
			// Flags word: turn direction in bits 0 and 1, true course in bit 8, time in bit 9 and
			// fly over in bit 10.
			int flagWord = BitConverter.ToUInt16(rawdata,2);
			Flags flag = new Flags();
			turnDirection = (int)BitMath.Unpack(flagWord,0,1);
			trueCourse = flag.Get(flagWord,8);
			isTime = flag.Get(flagWord,9);
			flyOver = flag.Get(flagWord,10);
			// Fix and recommended fix: type in bits 0 to 4 and ident in bits 5 to 31, then the
			// region in bits 0 to 10 of the next DWORD.
			uint t = BitConverter.ToUInt32(rawdata,4);
			fixType = (FixType)BitMath.Unpack(t,0,4);
			fixIdent.Bgl = BitMath.Unpack(t,5,31);
			fixRegion.Bgl = (int)BitMath.Unpack(BitConverter.ToUInt32(rawdata,8),0,10);
			t = BitConverter.ToUInt32(rawdata,12);
			recommendedType = (FixType)BitMath.Unpack(t,0,4);
			recommendedIdent.Bgl = BitMath.Unpack(t,5,31);
			recommendedRegion.Bgl = (int)BitMath.Unpack(BitConverter.ToUInt32(rawdata,16),0,10);
			// Floats from 20: theta, rho in meters, course, distance in meters or time in minutes,
			// and the two altitudes in meters.
			theta = BitConverter.ToSingle(rawdata,20);
			rho.Meters = BitConverter.ToSingle(rawdata,24);
			course = BitConverter.ToSingle(rawdata,28);
			distance.Meters = BitConverter.ToSingle(rawdata,32);
			time = BitConverter.ToSingle(rawdata,32);
			altitude1.Meters = BitConverter.ToSingle(rawdata,36);
			altitude2.Meters = BitConverter.ToSingle(rawdata,40);
		}
		#endregion
	}
}
