/*
 * Holds one vertex of a polyline as a child scenery element. The constructor records the parent
 * and position and sets the type, and when given more than one byte it reads a 12-byte block into
 * longitude, latitude and altitude. Code writes those values back out as a PolylinePoint XML
 * element, and the three Location properties let an editor read or change them.
 */
using System;
using System.ComponentModel;
using WelnoVex.Flightsim;
using WelnoVex.Flightsim.Common;
using Scenery = WelnoVex.Flightsim.Scenery;

namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	/// <summary>
	/// SceneryObjectType.PolylinePoint.  Class for a PolylinePoint
	/// </summary>
	public class PolylinePoint : Scenery.SceneryObject.SceneryBase {

		public PolylinePoint( string objectName, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			constructor( objectName );

			// An empty or one-byte array skips parsing and leaves the location at its defaults.
			// Any other array shorter than 12 bytes makes the reads at offsets 0, 4 and 8 throw.
			if( rawdata.Length > 1 ) {
				Decompile( rawdata );
			}
		}

		private void constructor( string objectName ) {
			type = Enumerations.SceneryObjectType.PolylinePoint;
			Constructor( objectName );
			compiler = SceneryFile.FSCompiler.BGLComp;
		}

		public override string Code( Enumerations.FSVersion compileVersion, SceneryFile.FileType fileType ) {
			Common.XmlCode code = new Common.XmlCode( false );

			code.OpenElement( "PolylinePoint" );

			// Base-class output is embedded only for SDE files; other file types get just the
			// point's own values.
			if( fileType == SceneryFile.FileType.SDE ) {
				code.Include( base.Code( compileVersion, fileType ) );
			}

			code.Attribute( "latitude", latitude.Value, false );
			code.Attribute( "longitude", longitude.Value, false );
			code.CloseElement( "altitude", altitude.Value, altitude.Format );

			return code.Output;
		}

		public override SceneryObject.ObjectDraw Draw() {
			return base.Draw();
		}

		public override void Decompile( byte[] rawdata ) {
			base.Decompile( rawdata );
			longitude.Bgl = BitConverter.ToInt32( rawdata, 0 );
			latitude.Bgl = BitConverter.ToInt32( rawdata, 4 );
			altitude.Bgl = BitConverter.ToInt32( rawdata, 8 );
		}

		[Category("Location")]
		public string Latitude {
			get {
				return this.latitude.Value;
			}
			set {
				latitude.Value = value;
			}
		}

		[Category("Location")]
		public string Longitude {
			get {
				return this.longitude.Value;
			}
			set {
				longitude.Value = value;
			}
		}

		[Category("Location")]
		public double Altitude {
			get {
				return this.altitude.Value;
			}
			set {
				altitude.Value = value;
			}
		}
	}
}
