using System;
using System.ComponentModel;

using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord {
	[Serializable()]
	public class Start : SceneryBase {

		/// <summary>
		/// Taken straight from byte 6 as an enum value, with no range check.
		/// </summary>
		private RunwayNumber runwayNumber;
		private StartType startType;
        private RunwayDesignator runwayDesignator;

		public Start(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			// With one byte or less, decoding is skipped, so the name stays the one chosen in
			// constructor and every field keeps its default.
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
			type = SceneryObjectType.Start;
			if (objectName != string.Empty) {
				name = objectName;
			} else {
				name = type.ToString();
			}
            compiler = FSCompiler.BGLComp;
        }
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);

			xmlCode.OpenElement("Start");
			if (fileType == FileType.SDE) {
				// Base attributes are included only for SDE output.
				xmlCode.Include(base.Code(compileVersion, fileType));
			}

			xmlCode.Attribute("type", startType.ToString(), false);
			xmlCode.Attribute("lat", latitude.Decimal, false);
			xmlCode.Attribute("lon", longitude.Decimal, false);
			xmlCode.Attribute("alt", altitude.Value, altitude.Format, false);
			xmlCode.Attribute("heading", heading, false);
            // Enum values below 37 have their first character of the name dropped for the number
            // attribute; higher values are written unchanged.
            if (runwayNumber < RunwayNumber.NORTH) {
    			xmlCode.Attribute("number", runwayNumber.ToString().Substring(1), false);
            }
            else {
    			xmlCode.Attribute("number", runwayNumber.ToString(), false);
            }
            // The designator is the last attribute, written by the call that closes the element,
            // so new attributes must go above it.
            xmlCode.CloseElement("designator", runwayDesignator.ToString());

			return xmlCode.Output;
		}
		public override ObjectDraw Draw() {
			throw new Exception("The method or operation is not implemented.");
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
            runwayNumber = (RunwayNumber) rawdata[6];
			byte tmpByte = rawdata[7];
			// Byte 7 packs the designator in bits 0-3 and the start type in bits 4-7.
			runwayDesignator = (RunwayDesignator) BitMath.Unpack(tmpByte, 0, 3);
			startType = (StartType) BitMath.Unpack(tmpByte, 4, 7);
			// The position is read longitude first, then latitude, then altitude, each as a 32-bit
			// raw value.
			longitude.Bgl = BitConverter.ToInt32(rawdata, 8);
			latitude.Bgl = BitConverter.ToInt32(rawdata, 12);
			altitude.Bgl = BitConverter.ToInt32(rawdata, 16);
			// Heading is a 32-bit float at offset 20, which is why the record must be at least 24
			// bytes long.
			heading = BitConverter.ToSingle(rawdata, 20);
			// Must run after startType and runwayNumber are decoded, because the display name is
			// built from them.
			setName();
		}
		private void setName() {
			// Runway starts are named after their runway number, as "Start " plus the RunwayNumber
			// name. Every other type uses its type name, so two non-runway starts of the same type
			// end up with the same name.
			switch (startType) {
				case StartType.RUNWAY:
					name = "Start " + runwayNumber.ToString();
					break;
				default:
					name = "Start " + startType.ToString();
					break;
			}
		}

		[CategoryAttribute("Description")]
		public RunwayNumber RunwayNumber {
			get { return runwayNumber; }
			set { runwayNumber = value; }
		}
		[CategoryAttribute("Description")]
		public StartType StartType {
			get { return startType; }
			set { startType = value; }
		}
		[CategoryAttribute("Description")]
		public RunwayDesignator RunwayDesignator {
			get { return runwayDesignator; }
			set { runwayDesignator = value; }
		}
		[CategoryAttribute("Location")]
		public string Latitude {
			// Latitude and longitude are exposed as strings through Value, while Code writes their
			// Decimal form.
			get { return latitude.Value; }
			set { latitude.Value = value; }
		}
		[CategoryAttribute("Location")]
		public string Longitude {
			get { return longitude.Value; }
			set { longitude.Value = value; }
		}
		[CategoryAttribute("Location")]
		public double Altitude {
			get { return altitude.Value; }
			set { altitude.Value = value; }
		}
		[CategoryAttribute("Description")]
		public double Heading {
			get { return heading; }
			set { heading = value; }
		}
	}
}
