/*
 * Holds a marker placed in scenery, either read from raw bytes or built empty. An editor can
 * change its heading, type, position, ident and region through the categorised properties, and
 * Code turns it back into a single Marker XML element. The constructor sets the type and a default
 * name before any parsing. Parsing then replaces that name, so the name passed to the constructor
 * survives only when the byte array has fewer than two bytes.
 */
using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Types;
using Enumerations = WelnoVex.Flightsim.Enumerations;
using Scenery = WelnoVex.Flightsim.Scenery;
using WelnoVex.Flightsim;

namespace WelnoVex.Flightsim.Scenery.SceneryObject {
	/// <summary>
	/// SceneryObjectType.Marker.  Class for Marker
	/// </summary>
	[Serializable]
	public class Marker : Scenery.SceneryObject.SceneryBase {
		/// <summary>
		/// Set from byte 7 by a plain cast with no range check, so an unknown code is kept as its
		/// number and Code writes it that way.
		/// </summary>
		private Enumerations.MarkerType markerType;
		private FSIdent ident = new FSIdent(true);
		private FSRegion region = new FSRegion();

		public Marker( string objectName, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);

			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}

		private void constructor(string objectName) {
			type = Enumerations.SceneryObjectType.Marker;

			// An empty name falls back to the type's name, which is Marker here.
			if(objectName != string.Empty) {
				name = objectName;
			} else {
				name = type.ToString();
			}

			compiler = SceneryFile.FSCompiler.BGLComp;
			canCompile = true;
		}

		public override string Code(Enumerations.FSVersion compileVersion, SceneryFile.FileType fileType) {
			Common.XmlCode code = new Common.XmlCode( false );

			code.OpenElement( "Marker" );

			if (fileType == SceneryFile.FileType.SDE) {
				code.Include( base.Code( compileVersion, fileType ) );
			}

			code.Attribute( "region", this.region.ID, true );
			code.Attribute( "ident", this.ident.ID, true );
			code.Attribute( "lat", this.latitude.Decimal, false );
			code.Attribute( "lon", this.longitude.Decimal, false );
			code.Attribute( "alt", this.altitude.Value, this.altitude.Format, false );
			code.Attribute( "type", markerType.ToString(), false );
			code.Attribute( "heading", heading, true );
			code.CloseElement();

			return code.Output;
		}

		public override ObjectDraw Draw() {
			throw new Exception("The method or operation is not implemented.");
		}

		public override void Decompile(byte[] rawdata) {
			base.Decompile( rawdata );

			// The 16-bit value at bytes 5–6 maps 65280 steps onto a full turn: for example 32640
			// gives 32640 × 360 / 65280 = 180 degrees. After it come the type at byte 7,
			// longitude, latitude and altitude as 32-bit values at 8, 12 and 16, a 32-bit ident at
			// 20 and a 16-bit region at 24, so at least 26 bytes are needed.
			heading = BitConverter.ToUInt16(rawdata, 5) * 360D / 65280;
			markerType = (Enumerations.MarkerType)rawdata[7];
			longitude.Bgl = BitConverter.ToInt32( rawdata, 8 );
			latitude.Bgl = BitConverter.ToInt32( rawdata, 12 );
			altitude.Bgl = BitConverter.ToInt32( rawdata, 16 );
			ident.Bgl = BitConverter.ToUInt32( rawdata, 20 );
			region.Bgl = BitConverter.ToInt16( rawdata, 24);

			// This runs after the constructor has set the name, so whenever bytes are parsed the
			// display name follows the parsed marker type and the constructor's objectName is
			// discarded.
			name = "MARKER " + markerType.ToString();
		}

		#region Parameters
		[System.ComponentModel.Category( "Object Parameters" ), System.ComponentModel.Description( "Heading of Marker defined in degrees" )]
		public double Heading {
			get {
				return heading;
			}
			set {
				heading = value;
			}
		}

		[System.ComponentModel.Category( "Object Parameters" ), System.ComponentModel.Description( "Marker Type" )]
		public Enumerations.MarkerType MarkerType {
			get {
				return markerType;
			}
			set {
				markerType = value;
			}
		}

		[System.ComponentModel.Category( "Location" ), System.ComponentModel.Description( "Latitude of Marker" )]
		public string Latitude {
			get {
				return this.latitude.Value;
			}
			set {
				latitude.Value = value;
			}
		}

		[System.ComponentModel.Category( "Location" ), System.ComponentModel.Description( "Longitude of Marker" )]
		public string Longitude {
			get {
				return this.longitude.Value;
			}
			set {
				longitude.Value = value;
			}
		}

		[System.ComponentModel.Category( "Location" ), System.ComponentModel.Description( "Altitude of Marker" )]
		public double Altitude {
			get {
				return this.altitude.Value;
			}
			set {
				altitude.Value = value;
			}
		}

		[System.ComponentModel.Category( "Location" )]
		public string Ident {
			get {
				return this.ident.ID;
			}
			set {
				this.ident.ID = value;
			}
		}

		[System.ComponentModel.Category( "Location" )]
		public string Region {
			get {
				return this.region.ID;
			}
			set {
				this.region.ID = value;
			}
		}
		#endregion
	}
}
