using System;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    using Enumerations;
    using Scenery.SceneryFile;
    using Common;
    using Types;
    using General;

    public class Helipad : SceneryBase
    {
        private RunwaySurface surface;
        private HelipadType helipadType;
        private Boolean transparent;
        private Boolean closed;
        /// <summary>
        /// Length and width start as fresh dimension objects, so their properties can be read
        /// before any record is decoded.
        /// </summary>
        private FSDimension length = new FSDimension();
        private FSDimension width = new FSDimension();


        public Helipad(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            // Parent and offset are stored before setup, and only arrays longer than one byte are
            // decoded.
            this.constructor(objectName);
            if (rawdata.Length > 1)
            {
                this.Decompile(rawdata);
            }
        }
        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Helipad;
            // An empty name falls back to the type name, here "Helipad". A null name is not equal
            // to String.Empty, so it is stored as null.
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
        [System.ComponentModel.Category("Description")]
        public RunwaySurface Surface
        {
            get { return this.surface; }
            set { this.surface = value; }
        }
        [System.ComponentModel.Category("Description")]
        public HelipadType HelipadType
        {
            get { return this.helipadType; }
            set { this.helipadType = value; }
        }
        [System.ComponentModel.Category("Description")]
        public Boolean Transparent
        {
            get { return this.transparent; }
            set { this.transparent = value; }
        }
        [System.ComponentModel.Category("Description")]
        public Boolean Closed
        {
            get { return this.closed; }
            set { this.closed = value; }
        }
        [System.ComponentModel.Category("Location")]
        public string Longitude
        {
            get { return this.longitude.Value; }
            set { this.longitude.Value = value; }
        }
        [System.ComponentModel.Category("Location")]
        public string Latitude
        {
            get { return this.latitude.Value; }
            set { this.latitude.Value = value; }
        }
        [System.ComponentModel.Category("Location")]
        public Double Altitude
        {
            get { return this.altitude.Value; }
            set { this.altitude.Value = value; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public Double Length
        {
            get { return this.length.Value; }
            set { this.length.Value = value; }
        }
        [System.ComponentModel.Category("Dimensions")]
        public Double Width
        {
            get { return this.width.Value; }
            set { this.width.Value = value; }
        }
        [System.ComponentModel.Category("Description")]
        public Double Heading
        {
            get { return this.heading; }
            set { this.heading = value; }
        }
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode result = new XmlCode(false);
            result.OpenElement("Helipad");

            if (fileType == FileType.SDE)
            {
                result.Include(base.Code(compileVersion, fileType));
            
            }
            // Decimal is used here rather than Value, so the XML always carries plain degrees even
            // when DefinedUnits.Coordinates is DDM.
            result.Attribute("lat", this.latitude.Decimal, false);
            result.Attribute("lon", this.longitude.Decimal, false);
            result.Attribute("alt", this.altitude.Value, this.altitude.Format, false);
            result.Attribute("surface", this.surface.ToString(), false);
            result.Attribute("heading", this.heading, false);
            result.Attribute("length", this.length.Value, this.length.Format, false);
            result.Attribute("width", this.width.Value, this.width.Format, false);
            result.Attribute("type", this.helipadType.ToString(), false);
            result.Attribute("closed", this.closed, false);
            result.CloseElement("transparent", this.transparent);
            return result.Output;
           
        }
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
            // Byte 6 is cast straight to the enum, so any byte value is accepted even if no
            // RunwaySurface member matches it.
            this.surface = (RunwaySurface)rawdata[6];
            // Byte 7 carries several values: BitMath.Unpack with arguments 0 and 3 yields the
            // helipad type, and Flags.Get at positions 4 and 5 yields transparent and closed.
            Byte _flag = rawdata[7];
            this.helipadType = (HelipadType)BitMath.Unpack(_flag, 0, 3);
            Flags flags = new Flags();
            this.transparent = flags.Get(_flag,4);
            this.closed = flags.Get(_flag,5);
            // In this record longitude comes before latitude (bytes 12-15, then 16-19), the
            // reverse of the Arc and Origin layouts. Altitude is the 32-bit integer at bytes
            // 20-23.
            this.longitude.Bgl = BitConverter.ToInt32(rawdata, 12);
            this.latitude.Bgl = BitConverter.ToInt32(rawdata, 16);
            this.altitude.Bgl = BitConverter.ToInt32(rawdata, 20);
            // Length, width and heading are 32-bit floats at offsets 24, 28 and 32, so the record
            // must hold at least 36 bytes or BitConverter throws. Bytes 8-11 are not read.
            this.length.Bgl = BitConverter.ToSingle(rawdata, 24);
            this.width.Bgl = BitConverter.ToSingle(rawdata, 28);
            this.heading = BitConverter.ToSingle(rawdata, 32);

        }
    }
}
