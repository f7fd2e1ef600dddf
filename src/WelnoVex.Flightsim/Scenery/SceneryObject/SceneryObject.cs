/*
 * Holds a placed scenery object record together with the one sub-record it carries: a library
 * object, windsock, effect, trigger, beacon or one of six building shapes, plus an optional
 * attached object. A constructor first fixes the type and the FS9 or FSX layout, either from a
 * numeric record id or directly. It then names the object, parses the bytes and registers which
 * child types the editor may add. Parsing reads the common header, picks the sub-record's start
 * from the layout, and hands the remaining bytes to a child object kept in items. Code writes the
 * header as XML attributes, each set flag as an empty element, and the children in a fixed order.
 */
using System;
using System.ComponentModel;
using WelnoVex.General;
using Scenery = WelnoVex.Flightsim.Scenery;

namespace WelnoVex.Flightsim.Scenery.SceneryObject {
	/// <summary>
	/// Scenery Object Types.SceneryObject.  Class for a Scenery Object
	/// </summary>
	[Serializable]
	public class SceneryObject : Scenery.SceneryObject.SceneryBase {
		/// <summary>
		/// Pitch and bank are held in degrees once parsed. Their properties have no setter, so they
		/// change only through parsing and reach XML only through Code.
		/// </summary>
		private double pitch;
		private double bank;
		private Enumerations.ImageComplexity imageComplexity;
		private bool noAutogenSuppression;
		private bool noCrash;
		private bool noFog;
		private bool noShadow;
		private bool noZWrite;
		private bool noZTest;
		/// <summary>
		/// Chooses the byte layout used in parsing: FS9 puts the sub-record at byte 28, and every
		/// other value puts it at byte 44, after a 16-byte instance GUID.
		/// </summary>
		private Enumerations.FSVersion fsVersion;

		/// <summary>
		/// Derives both type and layout from the record id through setTypeFromId before parsing
		/// starts, because parsing depends on both.
		/// </summary>
		public SceneryObject( string objectName, int id, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			setTypeFromId( id );
			constructor( objectName, rawdata );
		}
		/// <summary>
		/// Fixes the FSX layout and the generic SceneryObject type. With this type, non-empty bytes
		/// reach the default branch of the parsing switch, which throws.
		/// </summary>
		public SceneryObject( string objectName, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			type = Enumerations.SceneryObjectType.SceneryObject;
			fsVersion = Enumerations.FSVersion.FSX;
			constructor( objectName, rawdata );
		}

		/// <summary>
		/// Takes the type from the caller and always uses the FSX layout.
		/// </summary>
		public SceneryObject( string objectName, Enumerations.SceneryObjectType thisType, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			type = Enumerations.SceneryObjectType.SceneryObject;
			type = thisType;
			fsVersion = Enumerations.FSVersion.FSX;
			constructor( objectName, rawdata );
		}

		/// <summary>
		/// Parses any non-empty array, a lower threshold than Marker's. The permitted child types
		/// are registered only after parsing has filled items.
		/// </summary>
		private void constructor( string objectName, byte[] rawdata ) {
			if( objectName != string.Empty ) {
				name = objectName;
			} else {
				name = type.ToString();
			}

			if( rawdata.Length > 0 ) {
				Decompile( rawdata );
			}

			compiler = SceneryFile.FSCompiler.BGLComp;
			loadChildren();
		}

		/// <summary>
		/// Each entry is built through MetaDataFactory with the arguments 0 and 1. treeOrder lists
		/// the same thirteen types as a comma-separated string, with AttachedObject moved from
		/// first to last, so the two lists are kept in step by hand.
		/// </summary>
		protected override void loadChildren() {
			base.loadChildren();

			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.AttachedObject, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.BiasXYZ, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.Beacon, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.Effect, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.FlatRoofBuilding, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.RidgeRoofBuilding, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.PeakedRoofBuilding, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.SlantRoofBuilding, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.PyramidalBuilding, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.MultiSidedBuilding, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.LibraryObject, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.Trigger, 0, 1 ) );
			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.Windsock, 0, 1 ) );

			treeOrder = "BiasXYZ,Beacon,Effect,FlatRoofBuilding,RidgeRoofBuilding,PeakedRoofBuilding,";
			treeOrder += "SlantRoofBuilding,PyramidalBuilding,MultiSidedBuilding,LibraryObject,Trigger,Windsock,AttachedObject";
		}

		/// <summary>
		/// Ids 1–4, 7 and 8 select the FS9 layout, and ids 10–13, 16 and 17 select the same types
		/// in the same order for FSX, each nine higher. For example, id 4 gives Effect with FS9 and
		/// id 13 gives Effect with FSX. Any other id, such as 5 or 9, gives Unknown, and parsing a
		/// record with such an id throws.
		/// </summary>
		private void setTypeFromId( int id ) {
			switch( id ) {
				case 1:
					type = Enumerations.SceneryObjectType.GenericBuilding;
					fsVersion = Enumerations.FSVersion.FS9;
					break;
				case 2:
					type = Enumerations.SceneryObjectType.SceneryObject;
					type = Enumerations.SceneryObjectType.LibraryObject;
					fsVersion = Enumerations.FSVersion.FS9;
					break;
				case 3:
					type = Enumerations.SceneryObjectType.Windsock;
					fsVersion = Enumerations.FSVersion.FS9;
					break;
				case 4:
					type = Enumerations.SceneryObjectType.Effect;
					fsVersion = Enumerations.FSVersion.FS9;
					break;
				case 7:
					type = Enumerations.SceneryObjectType.Trigger;
					fsVersion = Enumerations.FSVersion.FS9;
					break;
				case 8:
					type = Enumerations.SceneryObjectType.Beacon;
					fsVersion = Enumerations.FSVersion.FS9;
					break;
				case 10:
					type = Enumerations.SceneryObjectType.GenericBuilding;
					fsVersion = Enumerations.FSVersion.FSX;
					break;
				case 11:
					type = Enumerations.SceneryObjectType.LibraryObject;
					fsVersion = Enumerations.FSVersion.FSX;
					break;
				case 12:
					type = Enumerations.SceneryObjectType.Windsock;
					fsVersion = Enumerations.FSVersion.FSX;
					break;
				case 13:
					type = Enumerations.SceneryObjectType.Effect;
					fsVersion = Enumerations.FSVersion.FSX;
					break;
				case 16:
					type = Enumerations.SceneryObjectType.Trigger;
					fsVersion = Enumerations.FSVersion.FSX;
					break;
				case 17:
					type = Enumerations.SceneryObjectType.Beacon;
					fsVersion = Enumerations.FSVersion.FSX;
					break;
				default:
					type = Enumerations.SceneryObjectType.Unknown;
					fsVersion = Enumerations.FSVersion.UNKNOWN;
					break;
			}
		}
		/// <summary>
		/// Builds the XML in three parts: the opening element with location, orientation and image
		/// complexity as attributes, then one empty element for each set flag, then the child
		/// records.
		/// </summary>
		public override string Code( Enumerations.FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType ) {
			Common.XmlCode code = new Common.XmlCode( false );

			code.OpenElement( "SceneryObject" );

			if( fileType == SceneryFile.FileType.SDE ) {
				code.Include( base.Code( compileVersion, fileType ) );
			}

			code.Attribute( "lat", latitude.Decimal, false );
			code.Attribute( "lon", longitude.Decimal, false );
			code.Attribute( "alt", altitude.Value, altitude.Format, false );
			// bool.ToString gives True or False, which is upper-cased here to TRUE or FALSE.
			code.Attribute( "altitudeIsAgl", this.IsAGL.ToString().ToUpper(), false );
			code.Attribute( "pitch", pitch, false );
			code.Attribute( "bank", bank, false );
			code.Attribute( "heading", heading, false );
			// An image complexity read from the bytes that matches no enum member is written as
			// its number.
			code.CloseAttribute( "imageComplexity", imageComplexity.ToString() );

			if( noAutogenSuppression == true ) {
				code.EmptyElement( "NoAutogenSuppression" );
			}

			if( noCrash == true ) {
				code.EmptyElement( "NoCrash" );
			}

			if( noFog == true ) {
				code.EmptyElement( "NoFog" );
			}

			if( noShadow == true ) {
				code.EmptyElement( "NoShadow" );
			}

			if( noZWrite == true ) {
				code.EmptyElement( "NoZWrite" );
			}

			if( noZTest == true ) {
				code.EmptyElement( "NoZTest" );
			}

			//do this to make sure BiasXYZ comes first
			foreach( Scenery.SceneryObject.SceneryBase item in items ) {
				if( item.Type == Enumerations.SceneryObjectType.BiasXYZ ) {
					code.Include( item.Code( compileVersion, fileType ) );
				}
			}

			// The middle pass takes every child except BiasXYZ and AttachedObject, in the order
			// they sit in items. Together the three passes emit each child exactly once.
			foreach( Scenery.SceneryObject.SceneryBase item in items ) {
				if( item.Type != Enumerations.SceneryObjectType.BiasXYZ && item.Type != Enumerations.SceneryObjectType.AttachedObject ) {
					code.Include( item.Code( compileVersion, fileType ) );
				}
			}

			//and AttachedObject last
			foreach( Scenery.SceneryObject.SceneryBase item in items ) {
				if( item.Type == Enumerations.SceneryObjectType.AttachedObject ) {
					code.Include( item.Code( compileVersion, fileType ) );
				}
			}

			code.CloseElement( "SceneryObject" );

			return code.Output;
		}

		public override ObjectDraw Draw() {
			return new ObjectDraw();
		}

		public override void Decompile( byte[] rawdata ) {
			// The header starts with a 16-bit record id at byte 0 and a 16-bit record size at 2,
			// then longitude, latitude and altitude as 32-bit values at 4, 8 and 12. Byte 16
			// carries the seven flags, bytes 18, 20 and 22 the pitch, bank and heading angles, and
			// bytes 24–25 the image complexity. Bytes 26–27 are not read.
			base.Decompile( rawdata );

			Int16 objectId = BitConverter.ToInt16( rawdata, 0 );
			recordSize = BitConverter.ToInt16( rawdata, 2 );
			longitude.Bgl = BitConverter.ToInt32( rawdata, 4 );
			latitude.Bgl = BitConverter.ToInt32( rawdata, 8 );
			altitude.Bgl = BitConverter.ToInt32( rawdata, 12 );

			Flags flag = new Flags();
			byte objectFlags = rawdata[16];

			// Bit positions 0 to 6, as passed to Flags.Get, map to AGL altitude and then the six
			// No flags, in the same order Code writes them.
			altitude.IsAGL = flag.Get( objectFlags, 0 );
			noAutogenSuppression = flag.Get( objectFlags, 1 );
			noCrash = flag.Get( objectFlags, 2 );
			noFog = flag.Get( objectFlags, 3 );
			noShadow = flag.Get( objectFlags, 4 );
			noZWrite = flag.Get( objectFlags, 5 );
			noZTest = flag.Get( objectFlags, 6 );

			pitch = Common.FSConvert.BglAngleToDegrees( BitConverter.ToInt16( rawdata, 18 ) );
			bank = Common.FSConvert.BglAngleToDegrees( BitConverter.ToInt16( rawdata, 20 ) );
			heading = Common.FSConvert.BglAngleToDegrees( BitConverter.ToInt16( rawdata, 22 ) );
			imageComplexity = (Enumerations.ImageComplexity)BitConverter.ToInt16( rawdata, 24 );

			int subRecordPtr;

			// Only FS9 starts the sub-record at 28. FSX and UNKNOWN both read a 16-byte GUID from
			// bytes 28–43, record its position with addOffset, and start the sub-record at 44.
			if( fsVersion == Enumerations.FSVersion.FS9 ) {
				subRecordPtr = 28;
			} else {
				instanceID = new Guid( Common.ByteArray.Get( rawdata, 28, 16 ) );
				addOffset( "instanceId", 28, Enumerations.DataType.Guid );
				subRecordPtr = 44;
			}

			// Everything after the header belongs to the sub-record; for example, a 60-byte FSX
			// record leaves 60 − 44 = 16 bytes.
			int subRecordSize = rawdata.Length - subRecordPtr;

			Scenery.SceneryObject.SceneryBase objData;

			// Each child gets offset + subRecordPtr, which is this record's offset plus the
			// sub-record's position, and this object as its parent. TowerObject reuses
			// LibraryObject, and any type without a case, including Unknown and SceneryObject,
			// throws.
			switch( type ) {
				case Enumerations.SceneryObjectType.GenericBuilding:
					objData = getBuildingType( rawdata, subRecordPtr );
					break;
				case Enumerations.SceneryObjectType.LibraryObject:
					objData = new LibraryObject( "ObjectData", Common.ByteArray.Empty, offset + subRecordPtr, this );
					break;
				case Enumerations.SceneryObjectType.Windsock:
					objData = new Windsock( "WindSockData", Common.ByteArray.Empty, offset + subRecordPtr, this );
					break;
				case Enumerations.SceneryObjectType.Effect:
					objData = new Effect( "EffectData", Common.ByteArray.Empty, offset + subRecordPtr, this );
					break;
				case Enumerations.SceneryObjectType.Trigger:
					objData = new Trigger( "TriggerData", Common.ByteArray.Empty, offset + subRecordPtr, this );
					break;
				case Enumerations.SceneryObjectType.Beacon:
					objData = new Beacon( "BeaconData", Common.ByteArray.Empty, offset + subRecordPtr, this );
					break;
				case Enumerations.SceneryObjectType.TowerObject:
					objData = new LibraryObject( "ObjectData", Common.ByteArray.Empty, offset + subRecordPtr, this );
					break;
				default:
					throw new Exception( "Found unexpected scenery object type" );
			}

			// Buildings already received their bytes through the factory call in getBuildingType.
			// All other children are created empty and parsed here from the sub-record slice.
			if( type != Enumerations.SceneryObjectType.GenericBuilding ) {
				objData.Decompile( Common.ByteArray.Get( rawdata, subRecordPtr, subRecordSize ) );
			}

			items.Add( objData );

			// For FSX the sub-record starts at 44, so this check holds only when more than 64
			// bytes follow it; for FS9, starting at 28, more than 48 bytes must follow.
			if( type == Enumerations.SceneryObjectType.LibraryObject ) {
				if( subRecordPtr + 20 < subRecordSize ) {  //possible Attached Object
					getAttachedObject( rawdata, ref subRecordPtr, ref subRecordSize );
				}
			}
		}
		/// <summary>
		/// Skips the 20 bytes of the library sub-record and reads a 16-bit id there; ids 4096 and
		/// 4098 mark attached-object data, and any other id adds nothing. For an FS9 record the id
		/// sits at 28 + 20 = 48 and the pointer then moves to 52. There a 16-bit id is read, and at
		/// 54 the attached record's size, after which that many bytes from 52 are parsed.
		/// </summary>
		private void getAttachedObject( byte[] data, ref int localPointer, ref int subRecordSize ) {
			localPointer += 20;
			subRecordSize -= 20;

			Int16 subRecordId = BitConverter.ToInt16( data, localPointer );

			if( subRecordId == 4096 || subRecordId == 4098 ) {	//Attached Object Data or Attached Object data FSX
				localPointer += 4;
				int attachedDataId = BitConverter.ToInt16( data, localPointer );
				int attachedRecordSize = BitConverter.ToInt16( data, localPointer + 2 );

				Scenery.SceneryObject.SceneryBase attachedObject = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.AttachedObject, "", Common.ByteArray.Empty, offset + localPointer, this );
				// The layout is passed as its integer enum value, together with the slice of
				// attachedRecordSize bytes that starts at localPointer.
				attachedObject.Decompile( Common.ByteArray.Get( data, localPointer, attachedRecordSize ), (int)fsVersion );
				attachedObject.RecordSize = attachedRecordSize;
				items.Add( attachedObject );
			}
		}
		/// <summary>
		/// Copies every byte from localPointer to the end and reads the building kind from bytes
		/// 8–9 of that copy. The values 4, 6, 7, 8, 9 and 10 select flat, ridge, peaked, slant,
		/// pyramidal and multi-sided roofs, and any other value, 5 included, throws. The factory
		/// receives the whole copy as its raw data.
		/// </summary>
		private Scenery.SceneryObject.SceneryBase getBuildingType( byte[] data, int localPointer ) {
			Scenery.SceneryObject.SceneryBase buildingData;
			byte[] buildingSubRecord = Common.ByteArray.Get( data, localPointer, data.Length - localPointer );
			Int16 subRecordType = BitConverter.ToInt16( buildingSubRecord, 8 );

			switch( subRecordType ) {
				case 4:
					buildingData = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.FlatRoofBuilding, "", buildingSubRecord, offset + localPointer, this );
					break;
				case 6:
					buildingData = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.RidgeRoofBuilding, "", buildingSubRecord, offset + localPointer, this );
					break;
				case 7:
					buildingData = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.PeakedRoofBuilding, "", buildingSubRecord, offset + localPointer, this );
					break;
				case 8:
					buildingData = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.SlantRoofBuilding, "", buildingSubRecord, offset + localPointer, this );
					break;
				case 9:
					buildingData = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.PyramidalBuilding, "", buildingSubRecord, offset + localPointer, this );
					break;
				case 10:
					buildingData = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.MultiSidedBuilding, "", buildingSubRecord, offset + localPointer, this );
					break;
				default:
					throw new Exception( "Unknown Building Type encountered" );
			}

			return buildingData;

		}

		#region Properties
		#region Location

		[System.ComponentModel.Category( "Location" ), System.ComponentModel.Description( "Latitude of Object" )]
		public string Latitude {
			get {
				return this.latitude.Value;
			}
			set {
				latitude.Value = value;
			}
		}

		[System.ComponentModel.Category( "Location" ), System.ComponentModel.Description( "Longitude of Object" )]
		public string Longitude {
			get {
				return this.longitude.Value;
			}
			set {
				longitude.Value = value;
			}
		}

		[System.ComponentModel.Category( "Location" ), System.ComponentModel.Description( "Altitude of Object in currently defined altitude units" )]
		public double Altitude {
			get {
				return this.altitude.Value;
			}
			set {
				altitude.Value = value;
			}
		}
		#endregion
		#region Flags
		[System.ComponentModel.Category( "Flags" ), System.ComponentModel.Description( "If True Altitude is AGL, else Altitude is AMSL" )]
		public bool IsAGL {
			get {
				return this.altitude.IsAGL;
			}
			set {
				altitude.IsAGL = value;
			}
		}

		/// <summary>
		/// Declared with new, so it hides a base member of the same name: code holding this object
		/// as SceneryBase reaches the base member, not this flag.
		/// </summary>
		[System.ComponentModel.Category( "Flags" )]
		public new bool NoAutogenSuppress {
			get {
				return this.noAutogenSuppression;
			}
			set {
				noAutogenSuppression = value;
			}
		}

		[System.ComponentModel.Category( "Flags" )]
		public bool NoCrash {
			get {
				return this.noCrash;
			}
			set {
				noCrash = value;
			}
		}

		[System.ComponentModel.Category( "Flags" )]
		public bool NoFog {
			get {
				return this.noFog;
			}
			set {
				noFog = value;
			}
		}

		[System.ComponentModel.Category( "Flags" )]
		public bool NoShadow {
			get {
				return this.noShadow;
			}
			set {
				noShadow = value;
			}
		}

		[System.ComponentModel.Category( "Flags" )]
		public bool NZWrite {
			get {
				return this.noZWrite;
			}
			set {
				noZWrite = value;
			}
		}

		[System.ComponentModel.Category( "Flags" )]
		public bool NoZTest {
			get {
				return this.noZTest;
			}
			set {
				noZTest = value;
			}
		}
		#endregion
		#region Object Parameters
		/// <summary>
		/// Read-only text formed by FSFormat.Angle from the stored degrees. In this class, pitch,
		/// bank and heading change only through parsing.
		/// </summary>
		[System.ComponentModel.Category( "Object Parameters" ), System.ComponentModel.Description( "Pitch Angle of Object" )]
		public string Pitch {
			get {
				return Common.FSFormat.Angle( pitch );
			}
		}

		[System.ComponentModel.Category( "Object Parameters" ), System.ComponentModel.Description( "Bank Angle of Object" )]
		public string Bank {
			get {
				return Common.FSFormat.Angle( bank );
			}
		}

		[System.ComponentModel.Category( "Object Parameters" ), System.ComponentModel.Description( "Heading of Object" )]
		public string Heading {
			get {
				return Common.FSFormat.Angle( heading );
			}
		}

		[System.ComponentModel.Category( "Object Parameters" ), System.ComponentModel.Description( "Image Complexity of Object.  Determines whether an  object gets displayed or not" )]
		public Enumerations.ImageComplexity ImageComplexity {
			get {
				return imageComplexity;
			}
			set {
				imageComplexity = value;
			}
		}
		#endregion
		#endregion
	}
}
