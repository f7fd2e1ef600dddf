using System;
using System.Windows.Forms;
using System.Collections;

using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class ApronEdgeLightCollection : SceneryBase
	{
		public ApronEdgeLightCollection(string objectName, byte[] rawdata, int offset, SceneryBase parent) {
			this.parent = parent;
            this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) {
				Decompile(rawdata);
			}
		}
		private void constructor(string objectName) {
			type = SceneryObjectType.ApronEdgeLights;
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
			children.Add(MetaDataFactory.New(SceneryObjectType.EdgeLights, 3, -1));
            treeOrder = "EdgeLights";
        }
		public override string Code(FSVersion compileVersion, FileType fileType) {
			XmlCode xmlCode = new XmlCode(false);

			xmlCode.OpenElement("ApronEdgeLights"); //Note this is not a typo in Microsoft code Apron is singular

			if (fileType == FileType.SDE) {
				xmlCode.Include(base.Code(compileVersion, fileType));
			}
			xmlCode.CloseAttribute();

			foreach (SceneryBase scenery in items) {
				xmlCode.Include(scenery.Code(compileVersion, fileType));
			}

			xmlCode.CloseElement("ApronEdgeLights");
			return xmlCode.Output;
		}
		public override void Decompile(byte[] rawdata)
		{
            base.Decompile(rawdata); 
			// The header counts are 16-bit values at bytes 8 and 10; vertex records of 8 bytes
			// each begin at byte 24.
			int vertexCount = BitConverter.ToInt16(rawdata, 8);
			int edgeCount = BitConverter.ToInt16(rawdata, 10);
			int rawDataStart = 24;
			
			ArrayList vertices = new ArrayList();
            for (int i = 0; i < vertexCount; i++) {
				SceneryBase vertex = ObjectFactory.New(SceneryObjectType.Vertex,
                    "Vertex " + i.ToString("000"), 
                    ByteArray.Get(rawdata, rawDataStart, 8),
                    offset + rawDataStart,
                    this);
                vertex.Comment = "Vertex " + i.ToString("000");
                vertices.Add(vertex);
                rawDataStart += 8;
            }

            int from = 0;
            int to = 0;
            ArrayList edge = new ArrayList();
            int chainEnd = 1;

            // The first edge is taken to run from vertex 0 to vertex 1 and is never read, so the
            // record needs at least two vertices.
            edge.Add(vertices[0]);
            edge.Add(vertices[1]);

            // Skips the vertex table and the first 8-byte edge. With 4 vertices the edge table
            // starts at 56 and reading begins at 64, which is why the loop runs edgeCount - 1
            // times.
            int EdgeStart = 24 + (vertexCount*8) + 8;

			for (int i = 0; i < edgeCount - 1; i++) {
                from = BitConverter.ToInt16(rawdata, EdgeStart + 4);
                to = BitConverter.ToInt16(rawdata, EdgeStart + 6);
                // Example: edges 1→2, 2→3, 5→6 after the first give the chains 0,1,2,3 and 5,6. A
                // vertex that starts a new chain is the same Vertex object already used elsewhere.
                if (from == chainEnd) {
                    chainEnd = to;
                    edge.Add(vertices[to]);
                } else {
    				EdgeLights edgeLights = new EdgeLights("", ByteArray.Empty, 0, this);
                    edgeLights.AddVertexList(edge);
	    			items.Add(edgeLights);
                    chainEnd = to;
                    // Clearing is safe because AddVertexList copies each vertex into the
                    // EdgeLights items.
                    edge.Clear();
                    edge.Add(vertices[from]);
                    edge.Add(vertices[to]);
                }
                EdgeStart += 8;
            }
        	// The chain still open when the loop ends is always flushed, so an edgeCount of 1
        	// gives one EdgeLights holding vertices 0 and 1.
        	EdgeLights lastEdge = new EdgeLights("", ByteArray.Empty, 0, this);
            lastEdge.AddVertexList(edge);
			items.Add(lastEdge);
		}
	}
}
