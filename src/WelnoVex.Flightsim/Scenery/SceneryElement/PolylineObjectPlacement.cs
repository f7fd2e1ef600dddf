/*
 * Decodes a placement record whose data is a single 16-byte GUID. Code writes that GUID back as
 * the braced id of a PolylineObjectPlacement XML element, and adds the base attributes only for
 * SDE output.
 */
using System;
using WelnoVex.Flightsim;
using WelnoVex.Flightsim.Common;
using Scenery = WelnoVex.Flightsim.Scenery;

namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	/// <summary>
	/// SceneryObjectType.PolylineObjectPlacement.  Class for a PolylineObjectPlacement: the GUID
	/// of a library object placed along an extrusion bridge
	/// </summary>
	public class PolylineObjectPlacement : Scenery.SceneryObject.SceneryBase {
		private Guid id = new Guid();

		public PolylineObjectPlacement( string objectName, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			constructor( objectName );

			// Data of one byte or less makes a new placement and is not decoded.
			if( rawdata.Length > 1 ) {
				Decompile( rawdata );
			}
		}

		private void constructor( string objectName ) {
			type = Enumerations.SceneryObjectType.PolylineObjectPlacement;
			Constructor( objectName );
			compiler = SceneryFile.FSCompiler.BGLComp;
		}

		public override string Code( Enumerations.FSVersion compileVersion, SceneryFile.FileType fileType ) {
			Common.XmlCode code = new Common.XmlCode( false );

			code.OpenElement( "PolylineObjectPlacement" );

			if( fileType == SceneryFile.FileType.SDE ) {
				code.Include( base.Code( compileVersion, fileType ) );
			}

			// Guid.ToString() gives the hyphenated form without braces, so the braces are added
			// here.
			code.CloseElement( "id", "{" + id.ToString() + "}" );

			return code.Output;
		}

		public override void Decompile( byte[] rawdata ) {
			base.Decompile( rawdata );
			// The GUID fills the first 16 bytes of the data; any bytes after them are not read.
			id = new Guid( Common.ByteArray.Get( rawdata, 0, 16 ) );
		}
	}
}
