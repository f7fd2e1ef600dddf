/*
 * Scenery element that writes itself as a DeleteFrequency XML element with frequency and type
 * attributes. The constructor sets the type and compiler, then passes rawdata to the base decoder
 * when it holds more than one byte.
 */
using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Common;


namespace WelnoVex.Flightsim.Scenery.SceneryElement {
	public class DeleteFrequency : WelnoVex.Flightsim.Scenery.SceneryObject.SceneryBase {
        
        private double frequency;
        private WelnoVex.Flightsim.Enumerations.ComType comType;

		public DeleteFrequency(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
			type = SceneryObjectType.DeleteFrequency;
			Constructor(objectName);
			compiler = FSCompiler.BGLComp;
		}
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);
			
            xmlCode.OpenElement("DeleteFrequency");
			// Only SDE output carries the base class's attributes; other file types get just
			// frequency and type.
			if (fileType == FileType.SDE) {
				xmlCode.Include(base.Code(compileVersion, fileType));
			}

            xmlCode.Attribute("frequency", frequency, false);
            // The com type is passed to the closing call, so it comes after frequency as the
            // element's last attribute.
            xmlCode.CloseElement("type", comType.ToString());
            return xmlCode.Output;
		}
		public void Decompile(byte[] rawdata) {
			base.Decompile(rawdata);
		}
	}
}
