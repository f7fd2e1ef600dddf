using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryElement;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	[Serializable]
	public class Runway:SceneryBase 
	{
		#region Declarations
		/// <summary>
		/// Both idents are read from raw 32-bit values at bytes 12 and 16 and exposed through their
		/// ID text.
		/// </summary>
		FSIdent primaryILSIdent=new FSIdent(false);
		FSIdent secondaryILSIdent=new FSIdent(false);

		FSDimension runwayLength=new FSDimension();
		FSDimension runwayWidth=new FSDimension();
		FSDimension primaryMarkingBias=new FSDimension();
		FSDimension secondaryMarkingBias=new FSDimension();
		RunwaySurface runwaySurface;
		WelnoVex.General.Flags flags=new WelnoVex.General.Flags();
		RunwayNumber primaryRunwayNumber;
		RunwayDesignator primaryRunwayDesignator;
		RunwayNumber secondaryRunwayNumber;
		RunwayDesignator secondaryRunwayDesignator;
		RunwayMarkings runwayMarkings;
		RunwayLights runwayLights;
		FSAltitude patternAltitude=new FSAltitude();
		/// <summary>
		/// Holds the six takeoff, landing and pattern-side flags read from byte 51; a set flag
		/// means NO or RIGHT.
		/// </summary>
		byte runwayPatternFlags;
		string primaryRunwayID;
		string secondaryRunwayID;
		RunwayElementID subRecordType;
		int subRecordSize;
		
		#endregion
		/// <summary>
		/// Arrays of one byte or fewer skip decoding and leave a runway with default values named
		/// from objectName.
		/// </summary>
		public Runway(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent=parent;
			this.offset=offset;
			constructor(objectName);
			if (rawdata.Length>1) Decompile(rawdata);
		}
		#region Constructors and Destructors
		void constructor(string objectName)
		{
			type=SceneryObjectType.Runway;
			if (objectName!=string.Empty)
				name=objectName;
			else
				name=type.ToString();
			compiler=FSCompiler.BGLComp;
			loadChildren();
			runwayMarkings= new RunwayMarkings("",this);
			runwayLights= new RunwayLights("",this);
		}
		protected override void loadChildren()
		{
			base.loadChildren();
			children.Add(MetaDataFactory.New(SceneryObjectType.RunwayMarkings,1,1));
			children.Add(MetaDataFactory.New(SceneryObjectType.RunwayLights,0,1));
			children.Add(MetaDataFactory.New(SceneryObjectType.OffsetThreshold,0,2));
			children.Add(MetaDataFactory.New(SceneryObjectType.BlastPad,0,2));
			children.Add(MetaDataFactory.New(SceneryObjectType.Overrun,0,2));
			children.Add(MetaDataFactory.New(SceneryObjectType.ApproachLights,0,1));
			children.Add(MetaDataFactory.New(SceneryObjectType.Vasi,0,2));
			children.Add(MetaDataFactory.New(SceneryObjectType.Ils,0,2));
			children.Add(MetaDataFactory.New(SceneryObjectType.RunwayStart,0,-1));
			// Code emits child groups in this same sequence. The two statements join into one list
			// ending "RunwayStart,Vasi,Ils".
			treeOrder="RunwayMarkings,RunwayLights,OffsetThreshold,BlastPad,Overrun,ApproachLights,RunwayStart,";
			treeOrder+="Vasi,Ils";

		}
		#endregion

		#region General Methodds
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode text=new XmlCode(false);
			
			XmlCode includedMarkings=new XmlCode(false);
			XmlCode includedRunwayLights=new XmlCode(false);
			XmlCode includedOverruns=new XmlCode(false);
			XmlCode includedBlastPads=new XmlCode(false);
			XmlCode includedOffsetThresholds=new XmlCode(false);
			XmlCode includedApproachLights=new XmlCode(false);
			XmlCode includedVasis=new XmlCode(false);
			XmlCode includedIlss=new XmlCode(false);
			XmlCode includedRunwayStarts=new XmlCode(false);
			
			text.OpenElement("Runway");
			// For SDE output the base code is spliced in while the start tag is still open, ahead
			// of lat, so it lands among the attributes.
			if (fileType==FileType.SDE) text.Include(base.Code(compileVersion,fileType));

			text.Attribute("lat",latitude.Decimal,false);
			text.Attribute("lon",longitude.Decimal,false);
			text.Attribute("alt",altitude.Value,altitude.Format,false);

			// Both unknown surface codes are written as UNKNOWN, and the stored field itself is
			// changed as a side effect of calling Code.
			if ((runwaySurface== RunwaySurface.UNKNOWN1)|(runwaySurface== RunwaySurface.UNKNOWN2)) runwaySurface=RunwaySurface.UNKNOWN;

			text.Attribute("surface",runwaySurface.ToString(),false);
			text.Attribute("heading",heading,false);
			text.Attribute("length",runwayLength.Value,runwayLength.Format,false);
			text.Attribute("width",runwayWidth.Value,runwayWidth.Format,false);
			// For numbers ordered below NORTH, the first character of the enum name is dropped;
			// NORTH and later names are written whole. generateRunwayID applies the same rule.
			if (primaryRunwayNumber<RunwayNumber.NORTH)
				text.Attribute("number",primaryRunwayNumber.ToString().Substring(1),false);
			else
				text.Attribute("number",primaryRunwayNumber.ToString(),false);
			text.Attribute("designator",primaryRunwayDesignator.ToString(),false);
			text.Attribute("patternAltitude",patternAltitude.Value,patternAltitude.Format,false);
			text.Attribute("primaryTakeoff",PrimaryTakeoff.ToString(),false);
			text.Attribute("primaryLanding",PrimaryLanding.ToString(),false);
			text.Attribute("primaryPattern",PrimaryPattern.ToString(),false);
			text.Attribute("secondaryTakeoff",SecondaryTakeoff.ToString(),false);
			text.Attribute("secondaryLanding",SecondaryLanding.ToString(),false);
			// The last attribute ends the start tag with ">", so the child fragments that follow
			// sit inside the element until CloseElement("Runway").
			text.CloseAttribute("secondaryPattern",SecondaryPattern.ToString());
			
			string childCode;
			SceneryObjectType childType;

			// Each child is coded once and routed into the buffer for its type; a child whose Type
			// matches none of these checks is not written.
			foreach( SceneryBase child in items)
			{
				childCode=child.Code(compileVersion,fileType);
				childType=child.Type;
				if (childType== SceneryObjectType.RunwayMarkings) {includedMarkings.Include(childCode); continue;}
				if (childType== SceneryObjectType.RunwayLights) {includedRunwayLights.Include(childCode); continue;}
				if (childType== SceneryObjectType.BlastPad) {includedBlastPads.Include(childCode); continue;}
				if (childType== SceneryObjectType.Overrun) {includedOverruns.Include(childCode); continue;}
				if (childType== SceneryObjectType.OffsetThreshold) {includedOffsetThresholds.Include(childCode); continue;}
				if (childType== SceneryObjectType.ApproachLights) {includedApproachLights.Include(childCode); continue;}
				if (childType== SceneryObjectType.Vasi) {includedVasis.Include(childCode); continue;}
				if (childType== SceneryObjectType.Ils) {includedIlss.Include(childCode); continue;}
				if (childType== SceneryObjectType.RunwayStart) {includedRunwayStarts.Include(childCode); continue;}
			}
			// The buffers are emitted in treeOrder, so the output order does not depend on the
			// order of items. Each empty buffer still adds a blank line through Include.
			text.Include(includedMarkings.Output);
			text.Include(includedRunwayLights.Output);
			text.Include(includedOffsetThresholds.Output);
			text.Include(includedBlastPads.Output);
			text.Include(includedOverruns.Output);
			text.Include(includedApproachLights.Output);
			text.Include(includedRunwayStarts.Output);
			text.Include(includedVasis.Output);
			text.Include(includedIlss.Output);

			text.CloseElement("Runway");
			return text.Output;
		}
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		public override void Decompile(byte[] rawdata)
		{
			// The base class reads its part of the record first; the fields below come from fixed
			// offsets in the same array.
			base.Decompile(rawdata);

			// recordSize, the 4-byte value at byte 2, bounds the subrecord loop below.
			recordSize=BitConverter.ToInt32(rawdata, 2);

			runwaySurface=(RunwaySurface)BitConverter.ToInt16(rawdata, 6);

			primaryRunwayNumber=(RunwayNumber)rawdata[8];
			primaryRunwayDesignator=(RunwayDesignator)rawdata[9];
			secondaryRunwayNumber=(RunwayNumber)rawdata[10];
			secondaryRunwayDesignator=(RunwayDesignator)rawdata[11];
			// Must follow the reads of bytes 8 to 11, because the IDs and the name are built from
			// those numbers and designators.
			generateRunwayID();
			name="Runway "+primaryRunwayID;

			primaryILSIdent.Bgl=BitConverter.ToUInt32(rawdata,12);
			secondaryILSIdent.Bgl=BitConverter.ToUInt32(rawdata, 16);
			longitude.Bgl=BitConverter.ToInt32(rawdata, 20);
			latitude.Bgl=BitConverter.ToInt32(rawdata, 24);
			altitude.Bgl=BitConverter.ToInt32(rawdata, 28);
			runwayLength.Bgl=BitConverter.ToSingle(rawdata, 32);
			runwayWidth.Bgl=BitConverter.ToSingle(rawdata, 36);
			heading=BitConverter.ToSingle(rawdata, 40);
			// Pattern altitude is taken as meters directly, whereas the other distances go through
			// their Bgl setters.
			patternAltitude.Meters=BitConverter.ToSingle(rawdata, 44);

			// The four bytes passed here span offsets 48 to 51, so they include the lights byte at
			// 50 and the pattern-flag byte at 51 that are read next.
			runwayMarkings.Decompile(ByteArray.Get(rawdata,48,4));
			// Markings and lights are always the first two items, ahead of any subrecords.
			items.Add(runwayMarkings);

			runwayLights.Bgl=rawdata[50];
			items.Add(runwayLights);

			runwayPatternFlags=rawdata[51];

			// A record of 52 bytes or fewer has no subrecords.
			if (rawdata.Length<=52) return;

			SceneryBase subrecord=new SceneryBase();
			int index=52;
			// Both bounds keep a whole 6-byte header inside the record and the array. For example,
			// with a recordSize and length of 80, a subrecord at 52 with size 16 covers bytes 52
			// to 67, and the next header at 68 with size 12 ends the walk at 80.
			while (index<recordSize-6 && index<=rawdata.Length-6) {
				subRecordType=(RunwayElementID)BitConverter.ToInt16(rawdata,index);
				index+=2;
				subRecordSize=BitConverter.ToInt32(rawdata,index);
				index+=4;
				// Sizes count the 6-byte header, so a size below six would move index backwards
				// onto the same header and loop forever; parsing stops instead.
				if (subRecordSize<6) break;
				// A size running past the data ends parsing.
				if (subRecordSize>rawdata.Length-index+6) {index=rawdata.Length-6; break;}
				// The slice starts at the header, index-6, so each child receives its own type and
				// size bytes. offset+index-6 is that start position within the file.
				byte[] subRecordData=ByteArray.Get(rawdata,index-6,subRecordSize);
				switch (subRecordType) {
					// The primary and secondary ids build the same class, and the slice passed
					// still begins with the type field that tells them apart.
					case RunwayElementID.PrimaryOffsetThreshold:
						subrecord=new RunwayExtension("",SceneryObjectType.OffsetThreshold,subRecordData,offset+index-6,this); break; 
					case RunwayElementID.SecondaryOffsetThreshold:
						subrecord=new RunwayExtension("",SceneryObjectType.OffsetThreshold,subRecordData,offset+index-6,this); break; 
					case RunwayElementID.PrimaryBlastpad:
						subrecord=new RunwayExtension(string.Empty,SceneryObjectType.BlastPad,subRecordData,offset+index-6,this); break; 
					case RunwayElementID.SecondaryBlastpad:
						subrecord=new RunwayExtension(string.Empty,SceneryObjectType.BlastPad,subRecordData,offset+index-6,this); break; 
					case RunwayElementID.PrimaryOverrun:
						subrecord=new RunwayExtension(string.Empty,SceneryObjectType.Overrun,subRecordData,offset+index-6,this); break; 
					case RunwayElementID.SecondaryOverrun:
						subrecord=new RunwayExtension(string.Empty,SceneryObjectType.Overrun,subRecordData,offset+index-6,this); break; 
					case RunwayElementID.PrimaryVasiLeft:
						subrecord=new Vasi("",subRecordData,offset+index-6,this); break; 
					case RunwayElementID.PrimaryVasiRight:
						subrecord=new Vasi("",subRecordData,offset+index-6,this); break; 
					case RunwayElementID.SecondaryVasiLeft:
						subrecord=new Vasi("",subRecordData,offset+index-6,this); break; 
					case RunwayElementID.SecondaryVasiRight:
						subrecord=new Vasi("",subRecordData,offset+index-6,this); break; 
					case RunwayElementID.PrimaryApproachLights:
						subrecord=new ApproachLight("",subRecordData,offset+index-6,this); break; 
					case RunwayElementID.SecondaryApproachLights:
						subrecord=new ApproachLight("",subRecordData,offset+index-6,this); break; 
					default:
						// An id with no case is kept as an UnknownObject, whose name shows the
						// enum text; for an undefined value, that text is the number.
						subrecord=new UnknownObject("Unknown Record "+subRecordType.ToString(),subRecordData,offset+index-6,this); break; 
				}
				items.Add(subrecord);
				// index already sits past the header, so adding size minus six moves it to the
				// next subrecord.
				index+=subRecordSize-6;
			}
		}
		private void generateRunwayID()
		{
			// Each ID is the number text, with the same leading-character rule as Code, plus the
			// first character of the designator name unless it is NONE.
			if ( primaryRunwayNumber < RunwayNumber.NORTH)
				primaryRunwayID = primaryRunwayNumber.ToString().Substring( 1 );
			else
				primaryRunwayID = primaryRunwayNumber.ToString();

			if (primaryRunwayDesignator!=RunwayDesignator.NONE)
				primaryRunwayID+=primaryRunwayDesignator.ToString().Substring(0,1);

			if ( secondaryRunwayNumber < RunwayNumber.NORTH)
				secondaryRunwayID = secondaryRunwayNumber.ToString().Substring( 1 );
			else
				secondaryRunwayID = secondaryRunwayNumber.ToString();

			if (secondaryRunwayDesignator!=RunwayDesignator.NONE) 
				secondaryRunwayID+=secondaryRunwayDesignator.ToString().Substring(0,1);
		
		
		}
		/// <summary>
		/// The Vor is written by Code only if its Type is Ils, in which case it is placed in the
		/// Ils group.
		/// </summary>
		public void AddILS(Vor ils)
		{
			this.items.Add(ils);

		}
		#endregion

		#region Properties
		[Browsable(false)]
		public string PrimaryRunwayID
		{
			get
			{
				// Changing the number or designator properties later does not refresh this ID.
				return primaryRunwayID;
			}
		}
		[Browsable(false)]
		public string SecondaryRunwayID
		{
			get
			{
				return secondaryRunwayID;
			}
		}
		[Category("Description")]
		public string PrimaryILSIdent 
		{
			get
			{
				return primaryILSIdent.ID;
			}
			set
			{
				primaryILSIdent.ID=value;
			}

		}
		[Category("Description")]
		public string SecondaryILSIdent 
		{
			get
			{
				return secondaryILSIdent.ID;
			}
			set
			{
				secondaryILSIdent.ID=value;
			}

		}
		[Category("Location")]
		public string Longitude 
		{
			get
			{
				return longitude.Value;
			}
			set
			{
				longitude.Value=value;
			}

		}
		[Category("Location")]
		public string Latitude 
		{
			get
			{
				return latitude.Value;
			}
			set
			{
				latitude.Value=value;
			}

		}
		[Category ("Location")]
		public double Altitude
		{
			get{return altitude.Value;}
			set {altitude.Value=value;}
		}
		[Category ("Dimensions")]
		public double Width
		{
			get{return runwayWidth.Value;}
			set {runwayWidth.Value=value;}
		}
		[Category("Dimensions")]
		public double Length
		{
			get{return runwayLength.Value;}
			set {runwayLength.Value=value;}
		}
		[Category("Dimensions")]
		public double PrimaryMarkingBias
		{
			get{return primaryMarkingBias.Value;}
			set {primaryMarkingBias.Value=value;}
		}
		[Category("Dimensions")]
		public double SecondaryMarkingBias
		{
			get{return secondaryMarkingBias.Value;}
			set {secondaryMarkingBias.Value=value;}
		}
		[Category("Description")]
		public RunwaySurface RunwaySurface
		{
			get {return runwaySurface;}
			set{runwaySurface=value;}
		}
		[Category("Description")]
		public RunwayNumber PrimaryRunwayNumber
		{
			get {return primaryRunwayNumber;}
			set{primaryRunwayNumber=value;}
		}
		[Category ("Description")]
		public double Heading
		{
			get{return heading;}
			set{heading=value;}
		}
		[Category ("Description")]
		public RunwayDesignator PrimaryRunwayDesignator
		{
			get {return primaryRunwayDesignator;}
			set{primaryRunwayDesignator=value;}
		}
		[Category("Description")]
		public RunwayNumber SecondaryRunwayNumber
		{
			get {return secondaryRunwayNumber;}
		}
		[Category ("Description")]
		public RunwayDesignator SecondaryRunwayDesignator
		{
			get {return secondaryRunwayDesignator;}
			set{secondaryRunwayDesignator=value;}
		}
		[Category("Pattern")]
		public YesNo PrimaryTakeoff
		{
			// Flag index 0 set means NO and clear means YES; setting YES clears the flag. For
			// example, with indices 0 and 2 set, PrimaryTakeoff reads NO and PrimaryPattern reads
			// RIGHT.
			get{if (flags.Get(runwayPatternFlags,0))return YesNo.NO;return YesNo.YES;}
			set{if (value==YesNo.YES) { flags.Set(ref runwayPatternFlags,0,false); return;} else {flags.Set(ref runwayPatternFlags,0,true); return;}}
		}
		[Category("Pattern")]
		public YesNo PrimaryLanding
		{
			get{if (flags.Get(runwayPatternFlags,1)) return YesNo.NO;return YesNo.YES;}
			set{if (value==YesNo.YES) { flags.Set(ref runwayPatternFlags,1,false); return;} else {flags.Set(ref runwayPatternFlags,1,true); return;}}
		}
		[Category("Pattern")]
		public LeftRight PrimaryPattern
		{
			// Flag index 2 selects the pattern side, RIGHT when set and LEFT when clear. Indices 3
			// to 5 repeat this scheme for the secondary end.
			get{if (flags.Get(runwayPatternFlags,2)) return LeftRight.RIGHT;return LeftRight.LEFT;}
			set{if (value==LeftRight.LEFT) { flags.Set(ref runwayPatternFlags,2,false); return;} else {flags.Set(ref runwayPatternFlags,2,true); return;}}
		}
		[Category("Pattern")]
		public YesNo SecondaryTakeoff
		{
			get{if (flags.Get(runwayPatternFlags,3)) return YesNo.NO;return YesNo.YES;}
			set{if (value==YesNo.YES) { flags.Set(ref runwayPatternFlags,3,false); return;} else {flags.Set(ref runwayPatternFlags,3,true); return;}}
		}
		[Category("Pattern")]
		public YesNo SecondaryLanding
		{
			get{if (flags.Get(runwayPatternFlags,4)) return YesNo.NO;return YesNo.YES;}
			set{if (value==YesNo.YES) { flags.Set(ref runwayPatternFlags,4,false); return;} else {flags.Set(ref runwayPatternFlags,4,true); return;}}
		}
		[Category("Pattern")]
		public LeftRight SecondaryPattern
		{
			get{if (flags.Get(runwayPatternFlags,5)) return LeftRight.RIGHT;return LeftRight.LEFT;}
			set{if (value==LeftRight.LEFT) { flags.Set(ref runwayPatternFlags,5,false); return;} else {flags.Set(ref runwayPatternFlags,5,true); return;}}
		}
		[Category("Pattern")]
		public double PatternAltitude
		{
			// The value is written by Code as patternAltitude using its own format.
			get{return patternAltitude.Value;}
			set{patternAltitude.Value=value;}
		}
		#endregion
	}
}
