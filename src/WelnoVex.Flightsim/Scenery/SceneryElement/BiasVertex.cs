/*
 * Decodes a binary vertex-bias record into two horizontal offsets, biasX and biasZ, and writes
 * them back as a Vertex XML element. The constructor sets the parent and offset, fills in the type
 * and compiler defaults, then decodes the bytes. Code later reads the same two FSDimension fields,
 * and adds the base SDE block only for SDE output.
 */
using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class BiasVertex : SceneryBase
	{
		private FSDimension biasX = new FSDimension();
		private FSDimension biasZ = new FSDimension();
		public double BiasX {get{return biasX.Value;} set{biasX.Value=value;}}
		public double BiasZ {get{return biasZ.Value;} set{biasZ.Value=value;}}

		#region Constructors
		public BiasVertex(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.BiasVertex;
			Constructor(objectName);
			compiler = FSCompiler.BGLComp;
		}
		#endregion

		#region Overrides
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode xml = new XmlCode();
			xml.OpenElement("Vertex");
			if(fileType == FileType.SDE){xml.Include(base.Code(compileVersion,fileType));}
			xml.Attribute("biasX",biasX.Value,biasX.Format);
			xml.CloseElement("biasZ",biasZ.Value,biasZ.Format);
			return xml.Output;
		}
        public override ObjectDraw Draw()
        {
            return base.Draw();
        }
        public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			// Two consecutive 4-byte floats follow the base decode: bytes 0–3 give biasX and bytes
			// 4–7 give biasZ, both assigned as meters.
			biasX.Meters = BitConverter.ToSingle(rawdata,0);
			biasZ.Meters = BitConverter.ToSingle(rawdata,4);
		}
		#endregion
	}
}
