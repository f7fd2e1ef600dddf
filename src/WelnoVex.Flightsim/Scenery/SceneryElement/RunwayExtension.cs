/*
 * Models a runway's blast pad, overrun or offset threshold and writes it out as a single XML
 * element. Construction picks the extension kind from the scenery object type. When a record is
 * supplied, parsing replaces the kind and the runway end using the record's ID, then reads
 * surface, length and width. Code then emits all of these as attributes of one element.
 */
using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class RunwayExtension : SceneryBase
    {
        /// <summary>
        /// Set first from the object type in the constructor helper, then overwritten by the record
        /// ID when a record is parsed. Code uses it to choose the element name.
        /// </summary>
        private RunwayExtensionType extensionType;
        private RunwaySurface surface;
        private RunwayEnd end;
        private int extensionID;
        /// <summary>
        /// The parser fills length and width in meters, while the Length and Width properties read
        /// and write Value.
        /// </summary>
        private FSDimension length = new FSDimension();
        private FSDimension width = new FSDimension();


        public RunwayExtension(string objectName, SceneryObjectType thisType, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            constructor(objectName, thisType);

			// An array of zero or one byte skips parsing and leaves an extension with default
			// fields. A null array throws on Length.
			if (rawdata.Length > 1) Decompile(rawdata);
		}

		private void  constructor(string objectName, SceneryObjectType thisType)
		{
			type = thisType;
			// Any object type other than the three listed leaves extensionType at its default.
			switch (type)
			{
				case SceneryObjectType.BlastPad:
					extensionType = RunwayExtensionType.BLASTPAD;
					break;
				case SceneryObjectType.OffsetThreshold:
					extensionType = RunwayExtensionType.OFFSET_THRESHOLD;
					break;
				case SceneryObjectType.Overrun:
					extensionType = RunwayExtensionType.OVERRUN;
					break;
			}

			Constructor(objectName);
			compiler = SceneryFile.FSCompiler.BGLComp;
		}

		public override string Code(FSVersion compileVersion, SceneryFile.FileType fileType)
		{
			XmlCode DataCode = new XmlCode(false);

			switch (extensionType)
			{
				case RunwayExtensionType.OFFSET_THRESHOLD:
					DataCode.OpenElement("OffsetThreshold");
					break;
				case RunwayExtensionType.OVERRUN:
					DataCode.OpenElement("Overrun");
					break;
				case RunwayExtensionType.BLASTPAD:
					DataCode.OpenElement("BlastPad");
					break;
			}
			// Attributes are written in the order end, length, width, surface, inside an element
			// named after extensionType.
			DataCode.Attribute("end", end.ToString(), false);
			DataCode.Attribute("length", length.Value, length.Format, false);
			DataCode.Attribute("width", width.Value, width.Format, true);
			DataCode.Attribute("surface", surface.ToString(), true);
			DataCode.CloseElement();

			return DataCode.Output;
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
            // Record layout as read here: Int16 ID at byte 0, Int16 surface at byte 6, then
            // single-precision length and width in meters at bytes 8 and 12. A record therefore
            // needs at least 16 bytes.
            extensionID = BitConverter.ToInt16 (rawdata, 0);
            // Must run after extensionID is read, because it derives both kind and end from it.
            getName();
			surface = (RunwaySurface) BitConverter.ToInt16 (rawdata, 6);
            length.Meters = BitConverter.ToSingle(rawdata, 8);
            width.Meters = BitConverter.ToSingle(rawdata, 12);
        }

		private void getName()
		{
            // Each known ID fixes kind and end together; for example, SecondaryBlastpad gives
            // BLASTPAD at SECONDARY. An unknown ID only renames the object, keeping the kind
            // chosen in the constructor and the previous end.
            switch ((RunwayElementID)extensionID) 
            {
                case RunwayElementID.PrimaryOffsetThreshold:
                    extensionType = RunwayExtensionType.OFFSET_THRESHOLD;
                    end = RunwayEnd.PRIMARY;
                    break;
                case RunwayElementID.SecondaryOffsetThreshold:
                    extensionType = RunwayExtensionType.OFFSET_THRESHOLD;
                    end = RunwayEnd.SECONDARY;
                    break;
                case RunwayElementID.PrimaryBlastpad:
                    extensionType = RunwayExtensionType.BLASTPAD;
                    end = RunwayEnd.PRIMARY;
                    break;
                case RunwayElementID.SecondaryBlastpad:
                    extensionType = RunwayExtensionType.BLASTPAD;
                    end = RunwayEnd.SECONDARY;
                    break;
                case RunwayElementID.PrimaryOverrun:
				    extensionType = RunwayExtensionType.OVERRUN;
                    end = RunwayEnd.PRIMARY;
                    break;
                case RunwayElementID.SecondaryOverrun:
                    extensionType = RunwayExtensionType.OVERRUN;
                    end = RunwayEnd.SECONDARY;
                    break;
				default:
					name = "Unknown runway extension type";
					break;
            }
        }

		public RunwaySurface Surface
		{
			get { return surface; }
			set { surface = value; }
		}

		public RunwayEnd End
		{
			get { return end; }
			set { end = value; }
		}

		public RunwayExtensionType ExtensionType
		{
			get { return extensionType; }
			set { extensionType = value; }
		}

		public double Width
		{
            get { return width.Value; }
			set
			{
				width.Value = value;
			}
		}

		public double Length
		{
			get{ return length.Value;}
			set { length.Value = value; }
		}
	}
}
