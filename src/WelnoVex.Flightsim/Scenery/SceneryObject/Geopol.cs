/*
 * Parses a polygon record into its kind, a bounding box and a list of Vertex children. It writes
 * the polygon back as a Geopol XML element whose children are the vertices in stored order. The
 * constructor sets type and name and registers Vertex as the only child kind; parsing fills items,
 * which Code then emits.
 */
using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    public class Geopol: SceneryBase
    {
        private GeopolType geopolType;
        FSLatitude minLatitude = new FSLatitude();
        FSLatitude maxLatitude = new FSLatitude();
        FSLongitude minLongitude = new FSLongitude();
        FSLongitude maxLongitude = new FSLongitude();
        /// <summary>
        /// Number of vertices, taken from the low bits of the count-and-type word. It sets how many
        /// 8-byte vertices are read.
        /// </summary>
        int vertexCount;

        public Geopol(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            constructor(objectName);

            if (rawdata.Length > 1) Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            type = SceneryObjectType.Geopol;
            if (objectName != string.Empty) name = objectName;
                else name = type.ToString();
            compiler = SceneryFile.FSCompiler.BGLComp;
            canCompile = true;

            loadChildren();
        }

        protected override void loadChildren()
        {
            base.loadChildren();
            children.Add(MetaDataFactory.New(SceneryObjectType.Vertex, 3, -1));
            treeOrder = "Vertex";
        }

        public override string Code(FSVersion compileVersion, SceneryFile.FileType fileType)
        {
            XmlCode DataCode = new XmlCode(false);

            DataCode.OpenElement("Geopol");
            if (fileType == SceneryFile.FileType.SDE) DataCode.Include(base.Code(compileVersion, fileType));
            // The type attribute closes the opening tag before the vertex elements, which follow
            // in items order.
            DataCode.CloseAttribute("type", geopolType.ToString());

            foreach(SceneryBase child in items)
            {
                DataCode.Include(child.Code(compileVersion, fileType));
            }

            DataCode.CloseElement("Geopol");
            return DataCode.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile (rawdata);
           
            // The UInt16 at byte 6 packs the vertex count in bits 0-13 and the polygon type in
            // bits 14-15. For example, 0x4005 gives 5 vertices and type 1.
            ushort countAndType = BitConverter.ToUInt16(rawdata, 6);
            vertexCount = (int) BitMath.Unpack((int) countAndType, 0, 13);
            uint polygonType = BitMath.Unpack((int) countAndType, 14, 15);
            // Type 1 (bit 14 set) is a boundary; any other value decodes as a coastline, so
            // unknown codes are not kept distinct.
            if (polygonType == 1) geopolType = GeopolType.BOUNDARY;
                else geopolType = GeopolType.COASTLINE;
            // Bounding box as four Int32 values: minimum longitude and latitude at bytes 8 and 12,
            // and the maxima at 16 and 20.
            minLongitude.Bgl = BitConverter.ToInt32(rawdata, 8);
            minLatitude.Bgl = BitConverter.ToInt32(rawdata, 12);
            maxLongitude.Bgl = BitConverter.ToInt32(rawdata, 16);
            maxLatitude.Bgl = BitConverter.ToInt32(rawdata, 20);

            // Vertices follow the 24-byte header at 8 bytes each, so 5 vertices occupy bytes 24 to
            // 63. Each child's offset is this record's offset plus its position, not the position
            // alone.
            int localPointer = 24;
            for (int v=0;v<vertexCount;v++)
            {
                SceneryBase v1 = SceneryFile.ObjectFactory.New(SceneryObjectType.Vertex, "", ByteArray.Get(rawdata, localPointer, 8), this.offset + localPointer, this);
                items.Add(v1);
                localPointer += 8;
            }
        }

        public GeopolType GeopolType
        {
            get { return geopolType; }
            set { geopolType = value; }
        }

        /// <summary>
        /// The bounds are read-only and exposed as the string Value of each coordinate.
        /// </summary>
        public string MinLatitude
        {
            get {return minLatitude.Value; }
        }

        public string MaxLatitude
        {
            get {return maxLatitude.Value; }
        }

        public string MinLongitude
        {
            get {return minLongitude.Value; }
        }
        public string MaxLongitude
        {
            get {return maxLongitude.Value; }
        }
    }
}
