using System;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Collections;

using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class EdgeLights : SceneryBase
	{

        private int vertexCount;
        private int edgeCount;

		public EdgeLights(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
			type = SceneryObjectType.EdgeLights;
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
			children.Add(MetaDataFactory.New(SceneryObjectType.Vertex, 3, -1));
            treeOrder = "Vertex";
        }
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);

			// The opening tag is written as literal text, so no base attributes are added, even
			// for SDE output.
			xmlCode.Include("<EdgeLights>");
			foreach (SceneryBase scenery in items) {
				xmlCode.Include(scenery.Code(compileVersion, fileType));
			}

			xmlCode.CloseElement("EdgeLights");
			return xmlCode.Output;
		}
		public override ObjectDraw Draw() {
			throw new Exception("The method or operation is not implemented.");
		}
        public override void Decompile(byte[] rawdata) {
        }
        /// <summary>
        /// Each element is cast to Vertex, so the list must hold only vertices. They are appended
        /// after any existing items and keep the parent they were created with.
        /// </summary>
        public void AddVertexList(ArrayList vertexList) {
            foreach (SceneryElement.Vertex vertex in vertexList) {
	    		items.Add(vertex);
            }
        }
	}
}
