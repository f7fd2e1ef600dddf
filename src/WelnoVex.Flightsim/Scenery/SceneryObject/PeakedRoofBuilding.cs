using System;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    using Types;
    using Enumerations;
    using Scenery.SceneryFile;
    using Common;    

    [Serializable]
    public class PeakedRoofBuilding : SceneryBase 
    {
        /// <summary>
        /// Stays 0 when no record is decoded, so Code then writes a scale of 0.
        /// </summary>
        private double scale;
        private int bottomTexture;
        private int roofTexture;
        private int topTexture;
        private int windowTexture;
        private int textureIndexBottomX;
        private int textureIndexBottomZ;
        private int textureIndexWindowX;
        private int textureIndexWindowY;
        private int textureIndexWindowZ;
        private int textureIndexTopX;
        private int textureIndexTopZ;
        private int textureIndexRoofX;
        private int textureIndexRoofZ;
        /// <summary>
        /// Sizes receive whole meters from signed 16-bit words, so each lies between -32768 and
        /// 32767.
        /// </summary>
        private FSDimension sizeX = new FSDimension();
        private FSDimension sizeZ = new FSDimension();
        private FSDimension sizeBottomY = new FSDimension();
        private FSDimension sizeWindowY = new FSDimension();
        private FSDimension sizeTopY = new FSDimension();
        private BuildingRoof roofType = BuildingRoof.PEAKED;
        private FSDimension sizeRoofY = new FSDimension();
        /// <summary>
        /// Starts at 0 and is set from the last word of the record, at offset 48.
        /// </summary>
        private int textureIndexRoofY;

        public PeakedRoofBuilding(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            this.constructor(objectName);
            // A record of 0 or 1 bytes leaves every field at its default; a null rawdata throws a
            // NullReferenceException on Length.
            if (rawdata.Length > 1)
            {
                this.Decompile(rawdata);
            }
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.PeakedRoofBuilding;
            // Only an exact empty string falls back to the type name; null passes the test and is
            // stored as the name.
            if (objectName != String.Empty)
            {
                this.name = objectName;
            }
            else
            {
                this.name = this.type.ToString();
            }
            this.compiler = FSCompiler.BGLComp;

        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode result = new XmlCode();
            result.OpenElement("GenericBuilding");

            if (fileType == FileType.SDE)
            {
                result.Include(base.Code(compileVersion, fileType));
            }
            // Each element's final attribute is written with CloseAttribute or CloseElement
            // instead of Attribute, so any added attribute belongs before that call.
            result.Attribute("scale", this.scale, false);
            result.Attribute("bottomTexture", this.bottomTexture, false);
            result.Attribute("roofTexture", this.roofTexture, false);
            result.Attribute("topTexture", this.topTexture, false );
            result.CloseAttribute("windowTexture", this.windowTexture);
            result.OpenElement("RectangularBuilding");
            result.Attribute("roofType", this.roofType.ToString(), false);
            result.Attribute("sizeX", this.sizeX.Meters, false);
            result.Attribute("sizeZ", this.sizeZ.Meters, false);
            result.Attribute("sizeBottomY", this.sizeBottomY.Meters, false );
            result.Attribute("textureIndexBottomX", this.textureIndexBottomX, false);
            result.Attribute("textureIndexBottomZ", this.textureIndexBottomZ, false);
            result.Attribute("sizeWindowY", this.sizeWindowY.Meters, false);
            result.Attribute("textureIndexWindowX", this.textureIndexWindowX, false);
            result.Attribute("textureIndexWindowY", this.textureIndexWindowY, false);
            result.Attribute("textureIndexWindowZ", this.textureIndexWindowZ, false);
            result.Attribute("sizeTopY", this.sizeTopY.Meters, false);
            result.Attribute("textureIndexTopX", this.textureIndexTopX, false);
            result.Attribute("textureIndexTopZ", this.textureIndexTopZ, false);
            result.Attribute("textureIndexRoofX", this.textureIndexRoofX, false);
            result.Attribute("textureIndexRoofZ", this.textureIndexRoofZ, false);
            // Same order as the record: the roof X and Z indices, then the roof height, then the
            // roof Y index.
            result.Attribute("sizeRoofY", this.sizeRoofY.Meters, false);
            result.CloseElement("textureIndexRoofY", this.textureIndexRoofY);
            result.CloseElement("GenericBuilding");
            return result.Output;

        }
        /// <summary>
        /// The same layout as the ridge roof building up to offset 46; the roof texture index Y at
        /// 48 ends the record, 50 bytes in all.
        /// </summary>
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            this.scale = BitConverter.ToSingle(this.rawBytes, 0);
            // Cast without a range check: an undefined word such as 9 is kept, and Code then
            // prints it as the number 9 through Enum.ToString.
            this.roofType = (BuildingRoof)BitConverter.ToInt16(rawdata, 8);
            this.sizeX.Meters = BitConverter.ToInt16(rawdata, 10);
            this.sizeZ.Meters = BitConverter.ToInt16(rawdata, 12);
            this.bottomTexture = BitConverter.ToInt16(rawdata, 14);
            this.sizeBottomY.Meters = BitConverter.ToInt16(rawdata, 16);
            this.textureIndexBottomX = BitConverter.ToInt16(rawdata, 18);
            this.textureIndexBottomZ = BitConverter.ToInt16(rawdata, 20);
            this.windowTexture = BitConverter.ToInt16(rawdata, 22);
            this.sizeWindowY.Meters = BitConverter.ToInt16(rawdata, 24);
            this.textureIndexWindowX = BitConverter.ToInt16(rawdata, 26);
            this.textureIndexWindowY = BitConverter.ToInt16(rawdata, 28);
            this.textureIndexWindowZ = BitConverter.ToInt16(rawdata, 30);
            this.topTexture = BitConverter.ToInt16(rawdata, 32);
            this.sizeTopY.Meters = BitConverter.ToInt16(rawdata, 34);
            this.textureIndexTopX = BitConverter.ToInt16(rawdata, 36);
            this.textureIndexTopZ = BitConverter.ToInt16(rawdata, 38);
            this.roofTexture = BitConverter.ToInt16(rawdata, 40);
            this.textureIndexRoofX = BitConverter.ToInt16(rawdata, 42);
            this.textureIndexRoofZ = BitConverter.ToInt16(rawdata, 44);
            this.sizeRoofY.Meters = BitConverter.ToInt16(rawdata, 46);
            // Needs bytes 48 and 49, so a record under 50 bytes throws here after all earlier
            // fields are already assigned.
            this.textureIndexRoofY = BitConverter.ToInt16(rawdata, 48);
        }
    }

}
