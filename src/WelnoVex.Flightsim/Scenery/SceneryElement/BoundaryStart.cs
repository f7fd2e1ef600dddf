using System;
using System.ComponentModel;
using System.Drawing.Design;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	/// <summary>
	/// Used in conjunction with BoundaryRegion for creating fenced off areas
	/// </summary>
	public class BoundaryStart : SceneryBase {
		private BoundaryAltitudeType		minimumAltitudeType;
		private BoundaryAltitudeType		maximumAltitudeType;
		private FSAltitude					altitudeMinimum = new FSAltitude();
		private FSAltitude					altitudeMaximum = new FSAltitude();
		private FSLatitude					latitudeMinimum = new FSLatitude();
		private FSLongitude					longitudeMinimum = new FSLongitude();
		private FSLatitude					latitudeMaximum = new FSLatitude();
		private FSLongitude					longitudeMaximum = new FSLongitude();
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="objectName">Name given to the object</param>
		/// <param name="rawdata">Byte array containing raw BGL data</param>
		/// <param name="offset">Offset in file where this object is</param>
		/// <param name="parent">Parent of this object</param>
		public BoundaryStart (string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			// A rawdata array of length 0 or 1 means no record to decode, so the object keeps its
			// default values. A null array throws here.
			if (rawdata.Length > 1) Decompile(rawdata);
		}
		private void constructor (string objectName) {
			// The type is set before the shared Constructor call runs, so that call sees
			// BoundaryStart as the type.
			type = SceneryObjectType.BoundaryStart;
			Constructor(objectName);
			compiler = FSCompiler.BGLComp;
		}
		/// <summary>
		/// Output object in XML format
		/// </summary>
		/// <param name="compileVersion">Target FS version</param>
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode result = new XmlCode(false);
			result.OpenElement("BoundaryStart");
			// Only SDE output carries the common base attributes. Other file types get the element
			// with its own attributes only.
			if (fileType == FileType.SDE) result.Include(base.Code(compileVersion, fileType));
			// The lat and lon attributes use the Value form, so their text follows the global
			// coordinate unit setting rather than always being decimal.
			result.Attribute("lat",latitude.Value,false);
			result.Attribute("lon",longitude.Value,false);
			result.Attribute("minimumAltitudeType", minimumAltitudeType.ToString(), false);
			result.Attribute("altitudeMinimum", altitudeMinimum.Value, altitudeMinimum.Format, false);
			result.Attribute("maximumAltitudeType", maximumAltitudeType.ToString(), false);
			// CloseElement writes altitudeMaximum as the final attribute and closes the tag. Any
			// attribute added later must go before this call.
			result.CloseElement("altitudeMaximum", altitudeMaximum.Value, altitudeMaximum.Format);

			return result.Output;
		}

		public override ObjectDraw Draw () {
			return base.Draw ();
		}

		#region Properties
		/// <summary>
		/// Gets or sets the latitude of the object
		/// </summary>
		[Category("Description")]
		public string Latitude {
			get {
				return latitude.Value;
			}
			set {
				latitude.Value = value;
			}
		}
		/// <summary>
		/// Gets or sets the longitude of the object
		/// </summary>
		[Category("Description")]
		public string Longitude {
			get {
				return longitude.Value;
			}
			set {
				longitude.Value = value;
			}
		}
		/// <summary>
		/// Gets or sets the minimum altitude type
		/// </summary>
		[Category("Description")]
		public BoundaryAltitudeType MinimumAltitudeType {
			get { return minimumAltitudeType; }
			set { minimumAltitudeType = value; }
		}
		/// <summary>
		/// Gets or sets the mimimum altitude
		/// </summary>
		[Category("Description")]
		public double AltitudeMinimum {
			get { return altitudeMinimum.Value; }
			set { altitudeMinimum.Value = value; }
		}
		/// <summary>
		/// Gets or sets the maximum altitude type
		/// </summary>
		[Category("Description")]
		public BoundaryAltitudeType MaximumAltitudeType {
			get { return maximumAltitudeType; }
			set { maximumAltitudeType = value; }
		}
		/// <summary>
		/// Gets or sets the maximum altitude
		/// </summary>
		[Category("Description")]
		public double AltitudeMaximum {
			get { return altitudeMaximum.Value; }
			set { altitudeMaximum.Value = value; }
		}
		/// <summary>
		/// Gets or sets the latitude minimum
		/// </summary>
		[Category("Description")]
		public string LatitudeMinimum {
			get { return latitudeMinimum.Value; }
			set { latitudeMinimum.Value = value; }
		}
		/// <summary>
		/// Gets or sets the longitude minimum
		/// </summary>
		[Category("Description")]
		public string LongitudeMinimum {
			get { return longitudeMinimum.Value; }
			set { longitudeMinimum.Value = value; }
		}
		/// <summary>
		/// Gets or sets the latitude maximum
		/// </summary>
		[Category("Description")]
		public string LatitudeMaximum {
			get { return latitudeMaximum.Value; }
			set { latitudeMaximum.Value = value; }
		}
		/// <summary>
		/// Gets or sets the longitude maximum
		/// </summary>
		[Category("Description")]
		public string LongitudeMaximum {
			get { return longitudeMaximum.Value; }
			set { longitudeMaximum.Value = value; }
		}
		#endregion

		/// <summary>
		/// Converts raw byte data into the object
		/// </summary>
		/// <param name="rawdata">Byte Array containing BGL file information</param>
		public override void Decompile (byte[] rawdata) {
			// All decoding is done by the base class. None of the minimum or maximum fields are
			// filled from raw data, so they keep their defaults after decoding.
			base.Decompile(rawdata);
		}
	}
}
