/*
 * Decodes a blast or boundary fence record: a vertex count, an instance GUID, a profile GUID and
 * then the fence's vertices. One class serves both kinds, with the SceneryObjectType passed to the
 * constructor choosing the XML element name. The vertices become Vertex items whose XML is nested
 * inside the fence element.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Design;

using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryElement;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord {
    public class Fence : SceneryBase {

        private short vertexCount;
        private Guid profile;

		public Fence(string objectName, SceneryObjectType thisType, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName, thisType);
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName, SceneryObjectType thisType) {
			type = thisType;
			if (objectName != string.Empty) {
				name = objectName;
			} else {
				name = type.ToString();
			}
			compiler = FSCompiler.BGLComp;

			loadChildren();
		}
        protected override void loadChildren() {
            base.loadChildren();
			children.Add(MetaDataFactory.New(SceneryObjectType.Vertex, 2, -1));
            treeOrder = "Vertex";
        }
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);
            // Any type other than BlastFence is written as BoundaryFence; the same test at the
            // close keeps the opening and closing tags matched.
            if (type == SceneryObjectType.BlastFence) {
    			xmlCode.OpenElement("BlastFence");
            } else {
                xmlCode.OpenElement("BoundaryFence");
            }

			if (fileType == FileType.SDE) {
				xmlCode.Include(base.Code(compileVersion, fileType));
			}

            // Guid.ToString gives the hyphenated form without braces, so the braces are added
            // here.
            xmlCode.CloseAttribute("profile", "{" + profile.ToString() + "}");

			foreach (SceneryBase scenery in items) {
				xmlCode.Include(scenery.Code(compileVersion, fileType));
			}

            if (type == SceneryObjectType.BlastFence) {
    			xmlCode.CloseElement("BlastFence");
            } else {
                xmlCode.CloseElement("BoundaryFence");
            }

			return xmlCode.Output;
		}
		public override ObjectDraw Draw() {
			return base.Draw();
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
            // Layout: a 16-bit vertex count at byte 6, the instance GUID at bytes 8-23, the
            // profile GUID at 24-39, then 8-byte vertices from byte 40.
            vertexCount = BitConverter.ToInt16(rawdata, 6);

            Byte[] tmp = new Byte[16];

            Array.Copy(rawdata, 8, tmp, 0, 16);
            instanceID = new Guid(tmp);

            // Reusing tmp is fine because the Guid constructor has already read the first 16
            // bytes.
            Array.Copy(rawdata, 24, tmp, 0, 16);
            profile = new Guid(tmp);   

            int rawDataStart = 40;
            int length = 8;
            // Three vertices, for example, occupy bytes 40-63. Each Vertex is given the record's
            // offset plus the start of its own block.
            for (int i = 0; i < vertexCount; i++) {

	            Vertex thisVertex = new Vertex(string.Empty, ByteArray.Get(rawdata, rawDataStart, length), offset + rawDataStart, this);
    			items.Add(thisVertex);

                rawDataStart += length;
            }
        }
        [CategoryAttribute("Description")]
		public Guid Profile {
			get { return profile; }
            set { profile = value; }
        }
        [CategoryAttribute("Debug")]
		public int VertexCount {
			get { return vertexCount; }
        }
    }
}
