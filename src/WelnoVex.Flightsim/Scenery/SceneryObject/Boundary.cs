/*
 * Parses a boundary record into its header values and a list of geometry child objects, and writes
 * it back as a Boundary XML element. The constructor fixes type and name and registers the allowed
 * child kinds. Parsing reads a 32-byte header, then walks tagged subrecords: a name subrecord
 * fills boundaryName, and each geometry subrecord adds Arc, Circle, Line, Origin, BoundaryStart or
 * unknown items. Header altitude and bounding-box values are copied into Circle and BoundaryStart
 * children, and Code emits BoundaryStart items ahead of all other children.
 */
using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryElement;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    [Serializable]
    public class Boundary: SceneryBase
    {
        private BoundaryType boundaryType;
        private string boundaryName;
        private BoundaryAltitudeType minimumAltitudeType;
        private BoundaryAltitudeType maximumAltitudeType;
        /// <summary>
        /// Header bounding box and altitude limits. They are read before any geometry so they can
        /// be pushed into Circle and BoundaryStart children as those are created.
        /// </summary>
        FSAltitude altitudeMinimum = new FSAltitude();
        FSAltitude altitudeMaximum = new FSAltitude();
        FSLatitude latitudeMinimum = new FSLatitude();
        FSLongitude longitudeMinimum = new FSLongitude();
        FSLatitude latitudeMaximum = new FSLatitude();
        FSLongitude longitudeMaximum = new FSLongitude();
        /// <summary>
        /// Origin index from byte 1 of the geometry element read most recently. It is a field, so
        /// its value carries over between loop iterations.
        /// </summary>
        int originIndex;
        /// <summary>
        /// Byte position within rawdata of the next subrecord or element to read.
        /// </summary>
        int localPointer;
        
        public Boundary(string objectName, byte[] rawdata, int offset, SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            constructor(objectName);

            if (rawdata.Length > 1) Decompile(rawdata);
        }

        private void constructor(string objectName)
        {
            type = SceneryObjectType.Boundary;
            // An empty objectName falls back to the type's enum name.
            if (objectName != string.Empty) name = objectName;
                else name = type.ToString();
            compiler = SceneryFile.FSCompiler.BGLComp;
            canCompile = true;

            loadChildren();
        }

        protected override void loadChildren()
        {
            base.loadChildren();
            children.Add(MetaDataFactory.New(SceneryObjectType.Com, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.BoundaryStart, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Arc, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Line, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Circle, 0, -1));
            children.Add(MetaDataFactory.New(SceneryObjectType.Origin, 0, -1));
            treeOrder = "BoundaryStart,Origin,Arc,Line,Circle,Com";
        }

        public override string Code(FSVersion compileVersion, SceneryFile.FileType fileType)
        {
            XmlCode DataCode = new XmlCode(false);
            XmlCode Elements = new XmlCode(false);
            XmlCode Start = new XmlCode(false);


            DataCode.OpenElement("Boundary");
            // Base attributes are included only for SDE output.
            if (fileType == SceneryFile.FileType.SDE) DataCode.Include(base.Code(compileVersion, fileType));
            DataCode.Attribute("type", boundaryType.ToString(), false);
            DataCode.Attribute("name", boundaryName, true);
            DataCode.CloseAttribute();


            // Children go into two buffers so every BoundaryStart comes out first while the others
            // keep their stored order. For example, items Line, BoundaryStart, Arc are written as
            // BoundaryStart, Line, Arc.
            foreach(SceneryBase child in items)
            {
                if (child.Type == SceneryObjectType.BoundaryStart)
                    { Start.Include(child.Code(compileVersion, fileType));}
                    else Elements.Include(child.Code(compileVersion, fileType));
            }
            DataCode.Include(Start.Output);
            DataCode.Include(Elements.Output);

            DataCode.CloseElement("Boundary");
            return DataCode.Output;
        }

        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public override void Decompile(byte[] rawdata)
        {
            base.Decompile (rawdata);
            // Header layout: Int32 record size at byte 2, boundary type at byte 6, both altitude
            // types at byte 7, then six Int32 values from byte 8 to 31. These are the minimum
            // longitude, latitude and altitude, followed by the same three maxima.
            recordSize = BitConverter.ToInt32(rawdata, 2);
            boundaryType = (BoundaryType) rawdata[6];
            byte altitudeTypes = rawdata[7];
            // The low four bits of byte 7 hold the minimum altitude type and the high four bits
            // the maximum.
            minimumAltitudeType = (BoundaryAltitudeType) BitMath.Unpack(altitudeTypes,0,3);
            maximumAltitudeType = (BoundaryAltitudeType) BitMath.Unpack(altitudeTypes,4,7);
            longitudeMinimum.Bgl = BitConverter.ToInt32(rawdata, 8);
            latitudeMinimum.Bgl = BitConverter.ToInt32(rawdata, 12);
            altitudeMinimum.Bgl = BitConverter.ToInt32(rawdata, 16);
            longitudeMaximum.Bgl = BitConverter.ToInt32(rawdata, 20);
            latitudeMaximum.Bgl = BitConverter.ToInt32(rawdata, 24);
            altitudeMaximum.Bgl = BitConverter.ToInt32(rawdata, 28);
            localPointer = 32;
            // Clamping to the buffer length keeps the walk inside rawdata when the stated record
            // size exceeds the bytes supplied.
            int dataEnd = Math.Min(recordSize, rawdata.Length);
            bool endOfData = false;
            // Each subrecord starts with an Int16 ID, so the loop needs more than two bytes before
            // dataEnd. It also stops on the end marker, a bad name length, or any unrecognized ID.
            while (!endOfData && localPointer < (dataEnd-2))
            {
                int recordType = BitConverter.ToInt16(rawdata, localPointer);
                switch(recordType)
                {
                    case 25: // Boundary name
                        // The Int32 size at +2 counts the 6-byte subrecord header. A size of 14
                        // therefore gives an 8-byte name starting at +6 and moves the pointer on
                        // by 14.
                        int nameLength = BitConverter.ToInt32(rawdata, localPointer + 2) - 6;
                        // A negative length, or one running past the buffer, ends parsing instead
                        // of reading out of range.
                        if (nameLength < 0 || nameLength > rawdata.Length - localPointer - 6)
                        {
                            endOfData = true;
                            break;
                        }
                        // The name bytes go through BitConverter.ToString's hex text, and
                        // FSConvert.ConvertBitString turns that into boundaryName.
                        boundaryName = FSConvert.ConvertBitString(BitConverter.ToString(rawdata, localPointer + 6, nameLength), true);
                        addOffset("name", localPointer + 6, DataType.String, ByteArray.Get(rawdata, localPointer + 6, nameLength));
                        localPointer += 6+nameLength;
                        break;
                    case 33: // Boundary geometry
                        // The element count is an Int16 at +6, and elements start at +8, 10 bytes
                        // each. The loop also stops once fewer than 10 bytes remain. For count 3
                        // at pointer 50, elements sit at 58, 68 and 78, and the pointer ends at
                        // 88, where the next subrecord begins.
                        int count = BitConverter.ToInt16(rawdata, localPointer + 6);
                        localPointer += 8;
                        for (int c=0;c<count && localPointer + 10 <= rawdata.Length;c++, localPointer+=10)
                        {
                            byte[] elementData = ByteArray.Get(rawdata, localPointer, 10);
                            // Byte 0 of each element selects its kind and byte 1 its origin index.
                            // Each child gets the whole 10 bytes plus its position within rawdata.
                            BoundaryLineType lineType = (BoundaryLineType) rawdata[localPointer];
                            originIndex = rawdata[localPointer+1];
                            switch(lineType)
                            {
                                case BoundaryLineType.ARC_CLOCKWISE:
                                    // Both arc directions are built from the same bytes; only the
                                    // Rotation set afterwards differs.
                                    Arc bna = new Arc("", elementData, localPointer, this);
                                    bna.Rotation = Rotation.CLOCKWISE;
                                    bna.Index = originIndex;
                                    items.Add(bna);
                                    break;
                                case BoundaryLineType.ARC_COUNTER_CLOCKWISE:
                                    Arc bnb = new Arc("", elementData, localPointer, this);
                                    bnb.Rotation = Rotation.COUNTER_CLOCKWISE;
                                    bnb.Index = originIndex;
                                    items.Add(bnb);
                                    break;
                                case BoundaryLineType.CIRCLE:
                                    // Circles are given the header altitude limits and altitude
                                    // types after construction.
                                    Circle c1 = new Circle("", elementData, localPointer, this);
                                    c1.AltitudeMaximum = altitudeMaximum.Value;
                                    c1.AltitudeMinimum = altitudeMinimum.Value;
                                    c1.MaximumAltitudeType = maximumAltitudeType;
                                    c1.MinimumAltitudeType = minimumAltitudeType;
                                    c1.Index = originIndex;
                                    items.Add(c1);
                                    break;
                                case BoundaryLineType.LINE:
                                    // Lines are built through the object factory and, unlike the
                                    // other kinds, get no origin index here.
                                    SceneryBase line = SceneryFile.ObjectFactory.New(SceneryObjectType.Line, "", elementData, localPointer, this);
                                    items.Add(line);
                                    break;
                                case BoundaryLineType.ORIGIN:
                                    Origin origin = new Origin("", elementData, localPointer, this);
                                    origin.Index = originIndex;
                                    items.Add(origin);
                                    break;
                                case BoundaryLineType.START:
                                    // The Int32 values at +2 and +6 are registered as offsets and
                                    // loaded into the inherited position fields. They are then
                                    // copied to the new BoundaryStart together with the header box
                                    // and altitudes.
                                    addOffset("startLongitude", localPointer+2, DataType.DWord);
                                    addOffset("startLatitude", localPointer+6, DataType.DWord);
                                    latitude.Bgl = BitConverter.ToInt32(rawdata, localPointer+2);
                                    longitude.Bgl = BitConverter.ToInt32(rawdata, localPointer+6);

                                    BoundaryStart bns = new BoundaryStart("",elementData,localPointer, this);
                                    bns.Longitude = longitude.Value;
                                    bns.Latitude = latitude.Value;
                                    bns.MaximumAltitudeType = maximumAltitudeType;
                                    bns.MinimumAltitudeType = minimumAltitudeType;
                                    bns.LongitudeMinimum = longitudeMinimum.Value;
                                    bns.LongitudeMaximum = longitudeMaximum.Value;
                                    bns.LatitudeMinimum = latitudeMinimum.Value;
                                    bns.LatitudeMaximum = latitudeMaximum.Value;
                                    bns.AltitudeMaximum = altitudeMaximum.Value;
                                    bns.AltitudeMinimum = altitudeMinimum.Value;
                                    items.Add(bns);
                                    break;
                                default:
                                    // Unrecognized element kinds are kept as Unknown items named
                                    // after the kind value, so later elements still parse.
                                    SceneryBase unknown = SceneryFile.ObjectFactory.New(SceneryObjectType.Unknown, lineType.ToString(), elementData, localPointer, this);
                                    items.Add(unknown);
                                    break;
                            }
                        }
                        // After each geometry subrecord, every BoundaryStart already in items is
                        // set to the last start position read, including starts added by earlier
                        // subrecords.
                        for(int i=0;i<items.Count;i++)
                        {
                            if (items[i].Type == SceneryObjectType.BoundaryStart)
                            {
                                BoundaryStart bs = (BoundaryStart) items[i];
                                bs.Latitude = latitude.Value;
                                bs.Longitude = longitude.Value;
                                items[i] = bs;
                            }
                        }
                        break;
                    case 18: // End of boundary data
                        endOfData = true;
                        break;
                    default:
                        endOfData = true;
                        break;
                }
            }
        }

        [Category("Description")]
        public BoundaryType BoundaryType
        {
            get {return boundaryType; }
            set {boundaryType = value; }
        }

        [Category("Description")]
        public string BoundaryName
        {
            get {return boundaryName; }
            set {boundaryName = value; }
        }
    }
}
