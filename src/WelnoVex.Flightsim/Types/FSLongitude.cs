using System;
using System.Globalization;
using System.Text;
using Microsoft.VisualBasic;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Types {
	/// <summary>
	/// Type for longitude in FS Scenery
	/// </summary>
	[Serializable]
	public class FSLongitude {
		private double				longitude;
		/// <summary>
		/// 0x0568 is exposed unchanged through FSUIPCOffset.
		/// </summary>
		private int					fsuipcOffset = 0x0568;

		public FSLongitude() {
			longitude = 0.0;
		}
		/// <summary>
		/// Gets and sets the Longitude in decimal format
		/// </summary>
		public double Decimal {
			get { return longitude; }
			set { 
				// A value outside -180 to 180 is ignored without an error, and the previous
				// longitude is kept.
				if (value < -180 || value > 180)
					return; // this improves data clean up when processing xml files (throws an error otherwise)
				else longitude = value;
			}
		}
		/// <summary>
		/// Gets and sets the Longitude in DDM format
		/// </summary>
		public string DDM {
			get {
				StringBuilder result = new StringBuilder();
				double d = this.longitude;
				if (d < 0) {
					d *= -1;
					result.Append("W");
				} else {
					result.Append("E");
				}
				short degrees = (short) Math.Floor(d);
				// For example, -1.5 is written as "W001 30.000000".
				double minutes = (d - degrees) * 60;
				result.Append(degrees.ToString("000") + " " + minutes.ToString("00.000000",NumberFormatInfo.InvariantInfo));
				return result.ToString();
			}
			set {
				// format "EDDD MM.MMMMMM" (or W), as the getter writes it
				int sign;
				double degrees, minutes;

				string ordinal = value.Substring(0,1).ToUpper();

				// A trailing apostrophe is removed before parsing, so "E001 30.5'" is accepted.
				if (value.Substring(value.Length-1,1) == "'")
					value = value.Substring(0, value.Length-1);

				switch (ordinal) {
					case "E" :
						sign = 1;
						break;
					case "W" :
						sign = -1;
						break;
					default :
						throw new Exception("Ordinal must be E or W");
				}
				// InStr is 1-based, so 0 means no space was found.
				if (Strings.InStr(value," ") == 0)
					throw new Exception("Format invalid - does not contain space");
				// The ordinal letter is dropped, leaving "DDD MM.MMMMMM" for the field split.
				value = value.Substring(1);

				degrees = Convert.ToDouble(WelnoVex.General.Common.NthField(value," ",1),NumberFormatInfo.InvariantInfo);
				minutes = Convert.ToDouble(WelnoVex.General.Common.NthField(value," ",2),NumberFormatInfo.InvariantInfo);
				// The result is assigned to the field directly, skipping the range check in
				// Decimal.
				longitude = sign * (degrees + minutes/60);
			}
		}
		/// <summary>
		/// Sets the Longitude in BGL format
		/// </summary>
		public int Bgl {
			set {
				// One unit is 360 / (0.75 * 2^30) degrees, offset by -180. For example, 0 gives
				// -180 and 402653184 gives 0.
				double d = value * 360.0/(Math.Pow(2, 30) * 0.75);
				this.longitude = d - 180.0;
			}
		}
		/// <summary>
		/// Sets the Longitude in XML format
		/// </summary>
		public string Xml {
			set {
				// An empty string sets the longitude to 0 instead of throwing.
				if (value == string.Empty) {
					this.Decimal = 0.0;
					return;
				}
				string ordinal = value.Substring(0,1).ToUpper();
				// A leading E or W selects DDM parsing. Anything else must be a decimal number.
				if (ordinal == "E" || ordinal == "W") {
					this.DDM = value;
				} else {
					this.Decimal = double.Parse(value);
				}
			}
		}
		/// <summary>
		/// Gets or sets the FSUIPC format for longitude
		/// </summary>
		public long FSUIPC {
			get {
				// One unit is 360 / 2^64 degrees, so 2^62 corresponds to 90 degrees.
				return (long)(longitude / (360.0 / Math.Pow(65536,4))); // (360/2^64)
			}
			set {
				longitude = (double)value * (360.0 / Math.Pow(65536,4)); // (360/2^64)
			}
		}

		public int FSUIPCOffset {
			get { return this.fsuipcOffset; }
		}
		/// <summary>
		/// Gets and sets the longitude using the default method
		/// </summary>
		public string Value {
			get {
				// The text form depends on the global DefinedUnits.Coordinates setting, so the
				// getter and setter must agree on the current unit.
				switch (DefinedUnits.Coordinates) {
					case CoordinateUnits.DDM :
						return this.DDM;
					default : 
						return this.Decimal.ToString("###0.0#####");
				}
			}
			set {
				switch (DefinedUnits.Coordinates) {
					case CoordinateUnits.DDM :
						this.DDM = value;
						break;
					default :
						// double.Parse uses the current culture here, unlike the invariant format
						// used by DDM.
						this.Decimal = double.Parse(value);
						break;
				}
			}
		}
	}
}
