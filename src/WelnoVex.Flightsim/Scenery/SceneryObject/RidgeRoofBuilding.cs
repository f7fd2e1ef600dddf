using System;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    using Types;
    using Enumerations;
    using Scenery.SceneryFile;
    using Common;    

    /// <summary>
    /// Serializable, so the FSDimension fields and the base class must support serialization as
    /// well.
    /// </summary>
    [Serializable]
    public class RidgeRoofBuilding : SceneryBase 
    {
        private double scale;
        private int bottomTexture;
        private int roofTexture;
        private int topTexture;
        private int windowTexture;
        /// <summary>
        /// The texture index fields are stored exactly as decoded and written back unchanged;
        /// nothing here checks their range.
        /// </summary>
        private int textureIndexBottomX;
        private int textureIndexBottomZ;
        private int textureIndexWindowX;
        private int textureIndexWindowY;
        private int textureIndexWindowZ;
        private int textureIndexTopX;
        private int textureIndexTopZ;
        private int textureIndexRoofX;
        private int textureIndexRoofZ;
        private int textureIndexGableY;
        private int gableTexture;
        private int textureIndexGableZ;
        private FSDimension sizeX = new FSDimension();
        private FSDimension sizeZ = new FSDimension();
        private FSDimension sizeBottomY = new FSDimension();
        private FSDimension sizeWindowY = new FSDimension();
        private FSDimension sizeTopY = new FSDimension();
        private BuildingRoof roofType = BuildingRoof.RIDGE;
        private FSDimension sizeRoofY = new FSDimension();

        public RidgeRoofBuilding(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            // Setup runs after parent and offset are stored. Arrays of one byte or fewer skip
            // decoding, leaving every size and texture at its default.
            this.constructor(objectName);
            if (rawdata.Length > 1)
            {
                this.Decompile(rawdata);
            }
        }

        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.RidgeRoofBuilding;
            // An empty name is replaced by the type name, "RidgeRoofBuilding"; a null name is kept
            // as null.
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
        /// <summary>
        /// The Category attributes sort these properties into Roof, Settings, Bottom, Window and
        /// Top groups when shown in a property grid.
        /// </summary>
        [System.ComponentModel.Category("Roof")]
        public double SizeRoofY
        {
            get { return this.sizeRoofY.Value; }
            set { this.sizeRoofY.Value = value; }
        }
        [System.ComponentModel.Category("Roof")]
        public int TextureIndexGableY
        {
            get { return this.textureIndexGableY; }
            set { this.textureIndexGableY = value; }
        }
        [System.ComponentModel.Category("Roof")]
        public int GableTexture
        {
            get { return this.gableTexture; }
            set { this.gableTexture = value; }
        }
        [System.ComponentModel.Category("Roof")]
        public int TextureIndexGableZ
        {
            get { return this.textureIndexGableZ; }
            set { this.textureIndexGableZ = value; }
        }
        [System.ComponentModel.Category("Settings")]
        public double Scale
        {
            // Read-only, so an editor can show the decoded scale but cannot change it.
            get { return this.scale; }
        }

        [System.ComponentModel.Category("Bottom")]
        public int BottomTexture
        {
            get { return this.bottomTexture; }
            set { this.bottomTexture = value; }
        }
        [System.ComponentModel.Category("Roof")]
        public int RoofTexture
        {
            get { return this.roofTexture; }
            set { this.roofTexture = value; }
        }

        [System.ComponentModel.Category("Top")]
        public int TopTexture
        {
            get { return this.topTexture; }
            set { this.topTexture = value; }
        }

        [System.ComponentModel.Category("Window")]
        public int WindowTexture
        {
            get { return this.windowTexture; }
            set { this.windowTexture = value; }
        }

        [System.ComponentModel.Category("Settings")]
        public int SizeX
        {
            // The cast truncates toward zero, so a stored 12.7 reads back as 12; the setter stores
            // the whole number as a double.
            get { return (int)this.sizeX.Value; }
            set { this.sizeX.Value = value; }
        }

        [System.ComponentModel.Category("Settings")]
        public int SizeZ
        {
            get { return (int)this.sizeZ.Value; }
            set { this.sizeZ.Value = value; }
        }

        [System.ComponentModel.Category("Bottom")]
        public int SizeBottomY
        {
            get { return (int)this.sizeBottomY.Value; }
            set { this.sizeBottomY.Value = value; }
        }

        [System.ComponentModel.Category("Bottom")]
        public int TextureIndexBottomX
        {
            get { return this.textureIndexBottomX; }
            set { this.textureIndexBottomX = value; }
        }
        [System.ComponentModel.Category("Window")]
        public int SizeWindowY
        {
            get { return (int)this.sizeWindowY.Value; }
            set { this.sizeWindowY.Value = value; }
        }

        [System.ComponentModel.Category("Window")]
        public int TextureIndexWindowX
        {
            get { return this.textureIndexWindowX; }
            set { this.textureIndexWindowX = value; }
        }

        [System.ComponentModel.Category("Window")]
        public int TextureIndexWindowY
        {
            get { return this.textureIndexWindowY; }
            set { this.textureIndexWindowY = value; }
        }

        [System.ComponentModel.Category("Window")]
        public int TextureIndexWindowZ
        {
            get { return this.textureIndexWindowZ; }
            set { this.textureIndexWindowZ = value; }
        }

        [System.ComponentModel.Category("Top")]
        public int SizeTopY
        {
            get { return (int)this.sizeTopY.Value; }
            set { this.sizeTopY.Value = value; }
        }

        [System.ComponentModel.Category("Top")]
        public int TextureIndexTopX
        {
            get { return this.textureIndexTopX; }
            set { this.textureIndexTopX = value; }
        }

        [System.ComponentModel.Category("Top")]
        public int TextureIndexTopZ
        {
            get { return this.textureIndexTopZ; }
            set { this.textureIndexTopZ = value; }
        }
        [System.ComponentModel.Category("Roof")]
        public int TextureIndexRoofX
        {
            get { return this.textureIndexRoofX; }
            set { this.textureIndexRoofX = value; }
        }

        [System.ComponentModel.Category("Roof")]
        public int TextureIndexRoofZ
        {
            get { return this.textureIndexRoofZ; }
            set { this.textureIndexRoofZ = value; }
        }

        [System.ComponentModel.Category("Roof")]
        public BuildingRoof RoofType
        {
            // Only a getter, so the roof type written by Code stays RIDGE unless a decoded record
            // supplied another value.
            get { return this.roofType; }
        }

        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            // The outer GenericBuilding element carries scale and the bottom, roof, top and window
            // textures. CloseAttribute after windowTexture ends its start tag so that
            // RectangularBuilding can be nested inside it.
            XmlCode result = new XmlCode();
            result.OpenElement("GenericBuilding");

            if (fileType == FileType.SDE)
            {
                result.Include(base.Code(compileVersion, fileType));
            }
            result.Attribute("scale", this.scale, false);
            result.Attribute("bottomTexture", this.bottomTexture, false);
            result.Attribute("roofTexture", this.roofTexture, false);
            result.Attribute("topTexture", this.topTexture, false );
            result.CloseAttribute("windowTexture", this.windowTexture);
            // Every size is written in meters, and each part's texture indices follow that part's
            // size.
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
            result.Attribute("sizeRoofY", this.sizeRoofY.Meters, false);
            result.Attribute("gableTexture", this.gableTexture, false);
            result.Attribute("textureIndexGableY", this.textureIndexGableY, false);
            // The two-argument CloseElement writes textureIndexGableZ as the last attribute and
            // ends RectangularBuilding; the next call then closes GenericBuilding.
            result.CloseElement("textureIndexGableZ", this.textureIndexGableZ);
            result.CloseElement("GenericBuilding");
            return result.Output;

        }
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }
        public override void Decompile(byte[] rawdata)
        {
            // After the base decoding, 16-bit fields from offset 8 through offset 52 are read in
            // the machine's byte order. The record must therefore be at least 54 bytes long or
            // BitConverter throws.
            base.Decompile(rawdata);

            // Scale is the 32-bit float at offset 0 of the inherited rawBytes buffer. Every other
            // field below comes from the rawdata argument, and bytes 4-7 are not read.
            this.scale = BitConverter.ToSingle(this.rawBytes, 0);
            // Offset 8 holds the roof type, and offsets 10 and 12 hold the X and Z footprint.
            // After that, the bottom, window and top parts each take a texture number, a height
            // and their texture indices in turn.
            this.roofType = (BuildingRoof)BitConverter.ToInt16(rawdata, 8);
            // ToInt16 is signed, so a raw value above 32767 decodes as negative; for example,
            // bytes FF FF give -1 meters.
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
            // The roof block is ordered differently: texture at 40, its indices at 42 and 44, then
            // the roof height at 46.
            this.roofTexture = BitConverter.ToInt16(rawdata, 40);
            this.textureIndexRoofX = BitConverter.ToInt16(rawdata, 42);
            this.textureIndexRoofZ = BitConverter.ToInt16(rawdata, 44);
            this.sizeRoofY.Meters = BitConverter.ToInt16(rawdata, 46);
            // Gable data follows at 48 (Y index), 50 (texture) and 52 (Z index).
            this.textureIndexGableY = BitConverter.ToInt16(rawdata, 48);
            this.gableTexture = BitConverter.ToInt16(rawdata, 50);
            this.textureIndexGableZ = BitConverter.ToInt16(rawdata, 52);
            this.sizeRoofY.Meters = BitConverter.ToInt16(rawdata, 46);
            this.textureIndexGableY = BitConverter.ToInt16(rawdata, 48);
            this.gableTexture = BitConverter.ToInt16(rawdata, 50);
            this.textureIndexGableZ = BitConverter.ToInt16(rawdata, 52);


        }
    }

}
