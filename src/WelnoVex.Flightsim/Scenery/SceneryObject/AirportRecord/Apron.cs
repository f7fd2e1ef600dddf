using System;

using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryElement;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
    /// <summary>
    /// Contains the data describing a paved apron area on an airport
    /// <code>
    /// .</code>
    /// </summary>
    [Serializable]
    public class Apron : SceneryBase
    {
        private RunwaySurface surface;
        private bool drawSurface;
        private bool drawDetail;
        private int vertexCount;

        private Flags flags = new Flags();

        /// <summary>
        /// Constructor for compiling a new object from a SDE file
        /// </summary>
        /// <param name="objectName">The value of the name attribute from the SDE element</param>
        /// <param name="rawdata">a byte array containing the raw scenery data</param>
        /// <param name="offset">local offset pointer</param>
        /// <param name="parent">the parent object</param>
        public Apron(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            constructor(objectName);

            // A one-byte array is treated as "no data", so only the name, type and child metadata
            // are set up and every field keeps its default.
            if (rawdata.Length > 1)
            {
                Decompile(rawdata);
            }
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="objectName">The value of the name attribute for the SDE element</param>
        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.Apron;
            // An empty name falls back to the type name, so an unnamed apron is listed as "Apron".
            if (objectName != string.Empty)
                this.name = objectName;
            else
                this.name = this.type.ToString();
            this.compiler = SceneryFile.FSCompiler.BGLComp;

            this.loadChildren();
        }

        protected override void loadChildren()
        {
            base.loadChildren();

            // An apron needs at least three vertices to form a polygon; the -1 leaves the upper
            // count open.
            this.children.Add(MetaDataFactory.New(SceneryObjectType.Vertex, 3, -1));

            this.treeOrder = "Vertex";
        }

        /// <summary>
        /// Constructs the XML code to describe this BGL object
        /// </summary>
        /// <param name="compileVersion">Compile as FS9 or FSX</param>
        /// <param name="fileType">Compile as BGL or SDE</param>
        /// <returns>An XML string describing this SDE object</returns>
        public override string Code(FSVersion compileVersion, SceneryFile.FileType fileType)
        {
            XmlCode code = new XmlCode(false);

            // The base attributes are written only for SDE output, so BGL output carries just the
            // apron's own attributes and vertices.
            code.OpenElement("Apron");
            if (fileType == SceneryFile.FileType.SDE)
                code.Include(base.Code(compileVersion, fileType));
            code.Attribute("surface", this.surface.ToString(), false);
            code.Attribute("drawSurface", this.drawSurface, false);
            code.CloseAttribute("drawDetail", this.drawDetail);

            foreach (SceneryBase child in this.items)
                code.Include(child.Code(compileVersion, fileType));

            code.CloseElement("Apron");
            return code.Output;
        }

        /// <summary>
        /// Not used in this version
        /// </summary>
        /// <returns>?</returns>
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        /// <summary>
        /// Decompiles a byte array representation of this object into it's appropriate attributes
        /// </summary>
        /// <param name="rawdata">the byte array</param>
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            // Byte 6 holds the surface, bytes 7-8 the vertex count, and the vertex list starts at
            // byte 9.
            this.surface = (RunwaySurface)rawdata[6];
            this.vertexCount = BitConverter.ToInt16(rawdata, 7);

            int subOffset = 9;
            int subSize = 8;

            // Each vertex takes 8 bytes, so vertex i starts at 9 + 8*i; for example, vertex 2
            // starts at byte 25. The offset given to each vertex is absolute, the apron's offset
            // plus subOffset.
            for (int i = 0; i < this.vertexCount; i++)
            {
                Vertex vertex = new Vertex("Vertex " + i.ToString("000"), ByteArray.Get(rawdata, subOffset, subSize), this.offset + subOffset, this);
                this.items.Add(vertex);
                subOffset += 8;
            }

            #region offsets
            // The int32 at byte 2 is used as a local position for a second block. The descriptors
            // below, and the two flags read after them, are all relative to this position.
            int pointer = BitConverter.ToInt32(rawdata, 2);

            this.addOffset("id2", pointer, DataType.Word);
            this.addOffset("size2", pointer + 2, DataType.DWord);
            this.addOffset("surface2", pointer + 6, DataType.Byte);
            // The byte at pointer+7 packs the flags: bit 0 is drawSurface, bit 1 is drawDetail,
            // and bits 2-7 are unused.
            this.addOffset("drawSurface", pointer + 7, DataType.PackedByte, 0, 0);
            this.addOffset("drawDetail", pointer + 7, DataType.PackedByte, 1, 1);
            this.addOffset("unused", pointer + 7, DataType.PackedByte, 2, 7);
            this.addOffset("vertexCount2", pointer + 8, DataType.Word);
            this.addOffset("triangleCount", pointer + 9, DataType.Word);

            #endregion offsets

            // These reads use the same bits as the descriptors above, so the flag values and the
            // offset map agree.
            this.drawSurface = this.flags.Get(rawdata[pointer+7], 0);
            this.drawDetail = this.flags.Get(rawdata[pointer + 7], 1);
        }

        /// <summary>
        /// The surface type of the apron.  Note there are additional surface types with higher values, which were undocumented
        /// </summary>
        public RunwaySurface Surface
        {
            get { return this.surface; }
            set { this.surface = value; }
        }

        /// <summary>
        /// If true then draw the nearby polygons of the background terrain using the colour set as the fill colour for this apron
        /// </summary>
        public bool DrawSurface
        {
            get { return this.drawSurface; }
            set { this.drawSurface = value; }
        }

        /// <summary>
        /// If true, then draw the nearby runway, taxiway, markings etc of the active surroundings
        /// </summary>
        public bool DrawDetail
        {
            get { return this.drawDetail; }
            set { this.drawDetail = value; }
        }
    }
}
