using System;

using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;

namespace WelnoVex.Flightsim.Scenery.SceneryObject {
	[Serializable()]
	public class ExtrusionBridge : SceneryBase {

        private ImageComplexity imageComplexity;
        private FSDimension roadWidth = new FSDimension();
        private Guid extrusionProfile = new Guid();
        private Guid materialSet = new Guid();
        private float probability;
        private bool suppressPlatform;
        private SceneryBase element = new SceneryBase();
        private int placementCount;
        private int pointCount;

		public ExtrusionBridge(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			// A full decode needs at least 112 bytes, plus 16 per placement and 12 per point.
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
            type = SceneryObjectType.ExtrusionBridge;
			if (objectName != string.Empty) {
				name = objectName;
			} else {
				name = type.ToString();
			}
			compiler = FSCompiler.BGLComp;
            canCompile = true;
            loadChildren();
		}

        protected override void loadChildren() {
            base.loadChildren();
            children.Add(MetaDataFactory.New(SceneryObjectType.AltitudeSampleLocation, 0, -1));       
            children.Add(MetaDataFactory.New(SceneryObjectType.PolylineObjectPlacement, 0, -1));       
            children.Add(MetaDataFactory.New(SceneryObjectType.PolylinePoint, 0, -1));       
            children.Add(MetaDataFactory.New(SceneryObjectType.BankShear, 0, -1));       
            // Names the same four types in the order they are added to children above.
            treeOrder = "AltitudeSampleLocation,PolylineObjectPlacement,PolylinePoint,BankShear";       
        }

		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);
            XmlCode altitudeSampleLocation = new XmlCode(false);
            XmlCode polylineObjectPlacement = new XmlCode(false);
            XmlCode polylinePoint = new XmlCode(false);

            string code;
            // Children are sorted into buckets by type. BankShear and other types fall to default
            // and are not written.
            foreach (SceneryBase item in items) {
                // Each child's XML is generated once and stored in its bucket, so the
                // ExtrusionBridge header can be written afterwards without visiting items again.
                code = item.Code(compileVersion, fileType);
                switch (item.Type) {
                    case SceneryObjectType.AltitudeSampleLocation:
                        altitudeSampleLocation.Include(code);
                        break;
                    case SceneryObjectType.PolylineObjectPlacement:
                        polylineObjectPlacement.Include(code);
                        break;
                    case SceneryObjectType.PolylinePoint:
                        polylinePoint.Include(code);
                        break;
                    default:
                        break;
                }
            }

            xmlCode.OpenElement("ExtrusionBridge");
			if (fileType == FileType.SDE) {
				xmlCode.Include(base.Code(compileVersion, fileType));
			}

            // The braces are added by hand, because Guid.ToString() with no format gives the bare
            // hyphenated form.
            xmlCode.Attribute("instanceId", "{" + instanceID.ToString() + "}", false);
            xmlCode.Attribute("imageComplexity", imageComplexity.ToString(), false);
            xmlCode.Attribute("probability", probability, false);
            // bool.ToString gives "True"; it is uppercased to TRUE for the XML.
            xmlCode.Attribute("suppressPlatform", suppressPlatform.ToString().ToUpper(), false);
			xmlCode.Attribute("roadWidth", roadWidth.Meters, true);
            xmlCode.Attribute("extrusionProfile", "{" + extrusionProfile.ToString() + "}", false);
            // materialSet closes the start tag, so every attribute must be written before this
            // call and the list wrappers after it.
            xmlCode.CloseAttribute("materialSet", "{" + materialSet.ToString() + "}");

            // Lists are written in the order samples, points, placements, whatever order the items
            // were in. Each wrapper is written only when it has content.
            if (altitudeSampleLocation.Output.Length > 0) {
                xmlCode.Include("<AltitudeSampleLocationList>");
                xmlCode.Include(altitudeSampleLocation.Output);
                xmlCode.CloseElement("AltitudeSampleLocationList");
            }
                
            if (polylinePoint.Output.Length > 0) {
                xmlCode.Include("<PolylinePointList>");
                xmlCode.Include(polylinePoint.Output);
                xmlCode.CloseElement("PolylinePointList");
            }
                
            if (polylineObjectPlacement.Output.Length > 0) {
                xmlCode.Include("<PolylineObjectPlacementList>");
                xmlCode.Include(polylineObjectPlacement.Output);
                xmlCode.CloseElement("PolylineObjectPlacementList");
            }
			
			xmlCode.CloseElement("ExtrusionBridge");

			return xmlCode.Output;
		}
		public override ObjectDraw Draw() {
			throw new Exception("The method or operation is not implemented.");
		}

        public override void Decompile(byte[] rawdata) {
            base.Decompile(rawdata);

            // The fixed fields are at offsets 24 through 108: image complexity, then GUIDs at 28,
            // 44 and 60, then floats at 100 and 104.
            imageComplexity = (ImageComplexity) BitConverter.ToInt16(rawdata, 24);
            // instanceID is a base field; it is overwritten here, and Code reads it back for the
            // instanceId attribute.
            instanceID = new Guid(ByteArray.Get(rawdata, 28, 16));
            extrusionProfile = new Guid(ByteArray.Get(rawdata, 44, 16));
            materialSet = new Guid(ByteArray.Get(rawdata, 60, 16));
            roadWidth.Meters = BitConverter.ToSingle(rawdata, 100);
            probability = BitConverter.ToSingle(rawdata, 104);

            // Only the value 2 sets the flag; any other byte leaves it false.
            if (rawdata[108] == 2) {
                suppressPlatform = true;
            }
            
            // Exactly two altitude samples, 12 bytes each, at the fixed offsets 76 and 88.
            element = ObjectFactory.New(SceneryObjectType.AltitudeSampleLocation, "",
                ByteArray.Get(rawdata, 76, 12),
                offset + 76,
                this);
            // The two samples are added before any placement or point, so they come first in
            // items.
            items.Add(element);
            element = ObjectFactory.New(SceneryObjectType.AltitudeSampleLocation, "",
                ByteArray.Get(rawdata, 88, 12),
                offset + 88,
                this);
            items.Add(element);

            // Placement count is one byte at 109, so at most 255. Point count is a 16-bit value at
            // 110.
            placementCount = rawdata[109];
            // Read as signed 16 bits, so a stored value above 32767 comes out negative and the
            // point loop then runs zero times.
            pointCount = BitConverter.ToInt16(rawdata, 110);

            // Placements of 16 bytes come first, then points of 12 bytes; with 2 placements the
            // points begin at 112 + 32 = 144.
            int rawDataStart = 112;
                
            // Each child's offset is this record's offset plus the child's position in rawdata, so
            // every child maps back into the same source as the record.
            for (int i = 0; i < placementCount; i++) {
                element = ObjectFactory.New(SceneryObjectType.PolylineObjectPlacement, "",
                    ByteArray.Get(rawdata, rawDataStart, 16),
                    offset + rawDataStart,
                    this);
                rawDataStart += 16;
                items.Add(element);
            }
            // Points continue from wherever the placements stopped; with no placements they begin
            // at 112.
            for (int i = 0; i < pointCount; i++) {
                element = ObjectFactory.New(SceneryObjectType.PolylinePoint, "",
                    ByteArray.Get(rawdata, rawDataStart, 12),
                    offset + rawDataStart,
                    this);
                rawDataStart += 12;
                items.Add(element);
            }
        }

		public ImageComplexity ImageComplexity {
			get { return imageComplexity; }
			set { imageComplexity = value; }
		}
        /// <summary>
        /// Reads and writes through Value rather than Meters; the conversion between the two is
        /// left to FSDimension.
        /// </summary>
        public double RoadWidth {
			get { return roadWidth.Value; }
			set { roadWidth.Value = value; }
		}
		public Guid ExtrusionProfile {
			get { return extrusionProfile; }
			set { extrusionProfile = value; }
		}
		public Guid MaterialSet {
			get { return materialSet; }
			set { materialSet = value; }
		}
		public float Probability {
			get { return probability; }
			set { probability = value; }
		}
		public bool SuppressPlatform {
			get { return suppressPlatform; }
			set { suppressPlatform = value; }
		}
	}
}
