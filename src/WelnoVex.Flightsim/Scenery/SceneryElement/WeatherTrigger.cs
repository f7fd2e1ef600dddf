/*
 * Decodes a weather trigger record. The record starts with a 14-byte head: trigger type, heading,
 * scalar and vertex count. Each counted 8-byte bias vertex follows and is built through the object
 * factory as a child item. Code writes the head as TriggerWeatherData attributes and then includes
 * each vertex's own XML.
 */
using System;
using System.IO.Compression;
using VB = Microsoft.VisualBasic;

namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	/// <summary>
	/// SceneryObjectType.WeatherTrigger.  Class for Weather Trigger Scenery Object
	/// </summary>
	public class WeatherTrigger : Scenery.SceneryObject.SceneryBase {
		private Enumerations.WeatherTriggerType weatherType;
		private double scalar;
		private int vertexCount;

		public WeatherTrigger( string objectName, byte[] rawdata, int offset, Scenery.SceneryObject.SceneryBase parent ) {
			this.parent = parent;
			this.offset = offset;
			constructor( objectName );

			if( rawdata.Length > 1 ) {
				Decompile( rawdata );
			}
		}

		private void constructor( string objectName ) {
			type = Enumerations.SceneryObjectType.WeatherTrigger;
			Constructor( objectName );
			compiler = SceneryFile.FSCompiler.BGLComp;
			// Registers BiasVertex as the child type this object holds; it is also the tree order.
			loadChildren();
		}

		protected override void loadChildren() {
			base.loadChildren();

			children.Add( Common.MetaDataFactory.New( Enumerations.SceneryObjectType.BiasVertex, 3, -1 ) );

			treeOrder = "BiasVertex";
		}

		public override string Code( Enumerations.FSVersion compileVersion, SceneryFile.FileType fileType ) {
			Common.XmlCode code = new Common.XmlCode( false );

			code.OpenElement( "TriggerWeatherData" );

			if( fileType == SceneryFile.FileType.SDE ) {
				code.Include( base.Code( compileVersion, fileType ) );
			}

			code.Attribute( "type", weatherType.ToString(), false );
			code.Attribute( "heading", heading, false );
			code.CloseElement( "scalar", scalar );

			foreach( Scenery.SceneryObject.SceneryBase item in items ) {
				code.Include( item.Code( compileVersion, fileType ) );
			}

			return code.Output;
		}

		public override void Decompile( byte[] rawdata ) {
			base.Decompile( rawdata );

			// Head layout: 16-bit type at 0, heading float at 2, scalar float at 6 and a 32-bit
			// vertex count at 10.
			weatherType = (Enumerations.WeatherTriggerType)BitConverter.ToInt16( rawdata, 0 );
			heading = BitConverter.ToSingle( rawdata, 2 );
			scalar = BitConverter.ToSingle( rawdata, 6 );
			vertexCount = BitConverter.ToInt32( rawdata, 10 );

			// The vertex records start right after the 14-byte head.
			var pointer = 14;

			for( int i = 0; i < vertexCount; i++ ) {
				// Vertex i starts at 14 + 8 * i, so vertex 2 starts at byte 30. Its file offset
				// adds the record's own offset.
				SceneryObject.SceneryBase obj = SceneryFile.ObjectFactory.New( Enumerations.SceneryObjectType.BiasVertex, "Vertex " + i.ToString(), Common.ByteArray.Get( rawdata, pointer, 8 ), offset + pointer, this );
				items.Add( obj );
				pointer += 8;
			}
		}

		#region "Properties"
		#region "Parameters"
		public Enumerations.WeatherTriggerType WeatherType {
			get {
				return weatherType;
			}
			set {
				weatherType = value;
			}
		}
		public double Heading {
			get {
				return heading;
			}
			set {
				heading = value;
			}
		}
		public double Scalar {
			get {
				return scalar;
			}
			set {
				scalar = value;
			}
		}
		#endregion
		#endregion
	}
}
