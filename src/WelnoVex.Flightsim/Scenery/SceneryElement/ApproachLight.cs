using System;

using WelnoVex.Flightsim.Common;

using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord;

using WelnoVex.General;

namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	/// <summary>
	/// Approach lights for one runway end, decoded from an 8-byte block.
	/// </summary>
	public class ApproachLight : SceneryObject.SceneryBase {

        private int elementId;
		private ApproachLightType lightType;
		private bool endlights;
		private bool reil;
		private bool touchdown;
		private int strobeCount;
        private RunwayEnd runwayEnd;

        /// <summary>
        /// Used only to test single bits of the system byte.
        /// </summary>
        private Flags flags = new Flags();

		public ApproachLight(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
            type = SceneryObjectType.ApproachLights;
			Constructor(objectName);
            runwayEnd = RunwayEnd.NOT_SET;
			compiler = FSCompiler.BGLComp;
		}
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);

			xmlCode.OpenElement("ApproachLights");
			if (fileType == FileType.SDE) {
				// Only SDE output carries the base class's own attributes ahead of the light
				// attributes.
				xmlCode.Include(base.Code(compileVersion, fileType));
			}

			xmlCode.Attribute("end", runwayEnd.ToString(), false);
			xmlCode.Attribute("system", lightType.ToString(), false);
			xmlCode.Attribute("strobes", strobeCount, false);
			xmlCode.Attribute("reil", reil, false);
			xmlCode.Attribute("touchdown", touchdown, false);
			// endLights is written last, by the call that also closes the element, so any
			// attribute added later must go before this line.
			xmlCode.CloseElement("endLights", endlights);

			return xmlCode.Output;
		}
		public override ObjectDraw Draw() {
			throw new System.Exception("The method or operation is not implemented.");
		}
		public override void Decompile(byte[] rawdata)
		{
			// Base fields are decoded first, and the lines below then assign name, so whatever
			// name was set before a decode is replaced.
			base.Decompile(rawdata);
            // Read as a signed 16-bit value at offset 0. A value of 16, or 0 from an empty field,
            // takes the secondary branch below.
            elementId = BitConverter.ToInt16(rawdata, 0);
            // The PrimaryApproachLights ID (15) marks the primary end; every other value is treated
            // as secondary.
            if ((RunwayElementID)elementId == RunwayElementID.PrimaryApproachLights) {
    			name = "Primary Approach Lights";
                runwayEnd = RunwayEnd.PRIMARY;
            }
            else {
    			name = "Secondary Approach Lights";
                runwayEnd = RunwayEnd.SECONDARY;
            }

            byte systemFlags = rawdata[6];
			// Byte 6 holds the system type in its low bits; bits 5, 6 and 7 are the end light,
			// REIL and touchdown flags.
			lightType = (ApproachLightType) BitMath.Unpack(systemFlags, 0, 4);
			endlights = flags.Get(systemFlags, 5);
			reil = flags.Get(systemFlags, 6);
			touchdown = flags.Get(systemFlags, 7);
            // The strobe count is a single byte, so 0 to 255.
            strobeCount = rawdata[7];


		}
		[System.ComponentModel.CategoryAttribute("Description")]
		public bool EndLights {
			get { return endlights; }
			set { endlights = value; }
		}
		[System.ComponentModel.CategoryAttribute("Description")]
		public bool REIL {
			get { return reil; }
			set { reil = value; }
		}
		[System.ComponentModel.CategoryAttribute("Description")]
		public bool Touchdown {
			get { return touchdown; }
			set { touchdown = value; }
		}
		[System.ComponentModel.CategoryAttribute("Description")]
		public ApproachLightType LightType {
			get { return lightType; }
			set { lightType = value; }
		}
		[System.ComponentModel.CategoryAttribute("Description")]
		public int StrobeCount {
			get { return strobeCount; }
			set { strobeCount = value; }
		}
		[System.ComponentModel.CategoryAttribute("Description")]
		public RunwayEnd RunwayEnd {
			get { return runwayEnd; }
			set { runwayEnd = value; }
		}
	}
}
