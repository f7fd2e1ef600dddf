using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	[Serializable]
	public class PyramidalBuilding : SceneryBase
	{
		#region Variables
		/// <summary>
		/// Texture numbers are kept as the raw 16-bit values read from the record and are written
		/// to XML unchanged.
		/// </summary>
		private int bottomTexture;
		private int roofTexture;
		private int topTexture;
		private int windowTexture;
		
		/// <summary>
		/// Stays 1 for an object built without data.
		/// </summary>
		private double scale=1;
		/// <summary>
		/// Texture index values for the bottom, window, top and roof parts, copied as plain
		/// integers between bytes and XML without conversion.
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
	
		private FSDimension sizeX = new FSDimension();
		private FSDimension sizeZ = new FSDimension();
		private FSDimension sizeTopX = new FSDimension();
		private FSDimension sizeTopZ = new FSDimension();
		private FSDimension sizeBottomY = new FSDimension();
		private FSDimension sizeWindowY = new FSDimension();
		private FSDimension sizeTopY = new FSDimension();
		#endregion
		#region Properties
		[System.ComponentModel.Category("Settings")]
		public double SizeX 
		{
			get{return sizeX.Value;}
			set{sizeX.Value = value;}
		}
		[System.ComponentModel.Category("Settings")]
		public double SizeZ 
		{
			get{return sizeZ.Value;}
			set{sizeZ.Value = value;}
		}
		[System.ComponentModel.Category("Top")]
		public double SizeTopX 
		{
			get{return sizeTopX.Value;}
			set{sizeTopX.Value = value;}
		}
		[System.ComponentModel.Category("Top")]
		public double SizeTopZ 
		{
			get{return sizeTopZ.Value;}
			set{sizeTopZ.Value = value;}
		}
		[System.ComponentModel.Category("Bottom")]
		public int BottomTexture 
		{
			get{return bottomTexture;}
			set{bottomTexture = value;}
		}
		[System.ComponentModel.Category("Bottom")]
		public double SizeBottomY 
		{
			get{return sizeBottomY.Value;}
			set{sizeBottomY.Value = value;}
		}
		[System.ComponentModel.Category("Bottom")]
		public int TextureIndexBottomX 
		{
			get{return textureIndexBottomX;}
			set{textureIndexBottomX = value;}
		}
		[System.ComponentModel.Category("Bottom")]
		public int TextureIndexBottomZ 
		{
			get{return textureIndexBottomZ;}
			set{textureIndexBottomZ = value;}
		}
		[System.ComponentModel.Category("Window")]
		public int WindowTexture 
		{
			get{return windowTexture;}
			set{windowTexture = value;}
		}
		[System.ComponentModel.Category("Window")]
		public double SizeWindowY 
		{
			get{return sizeWindowY.Value;}
			set{sizeWindowY.Value = value;}
		}
		[System.ComponentModel.Category("Window")]
		public int TextureIndexWindowX 
		{
			get{return textureIndexWindowX;}
			set{textureIndexWindowX = value;}
		}
		[System.ComponentModel.Category("Window")]
		public int TextureIndexWindowY 
		{
			get{return textureIndexWindowY;}
			set{textureIndexWindowY = value;}
		}
		[System.ComponentModel.Category("Window")]
		public int TextureIndexWindowZ 
		{
			get{return textureIndexWindowZ;}
			set{textureIndexWindowZ = value;}
		}
		[System.ComponentModel.Category("Top")]
		public int TopTexture 
		{
			get{return topTexture;}
			set{topTexture = value;}
		}
		[System.ComponentModel.Category("Top")]
		public double SizeTopY 
		{
			get{return sizeTopY.Value;}
			set{sizeTopY.Value = value;}
		}
		[System.ComponentModel.Category("Top")]
		public int TextureIndexTopX 
		{
			get{return textureIndexTopX;}
			set{textureIndexTopX = value;}
		}
		[System.ComponentModel.Category("Top")]
		public int TextureIndexTopZ 
		{
			get{return textureIndexTopZ;}
			set{textureIndexTopZ = value;}
		}
		[System.ComponentModel.Category("Roof")]
		public int RoofTexture 
		{
			get{return roofTexture;}
			set{roofTexture = value;}
		}
		[System.ComponentModel.Category("Roof")]
		public int TextureIndexRoofX 
		{
			get{return textureIndexRoofX;}
			set{textureIndexRoofX = value;}
		}
		[System.ComponentModel.Category("Roof")]
		public int TextureIndexRoofZ 
		{
			get{return textureIndexRoofZ;}
			set{textureIndexRoofZ = value;}
		}
		[System.ComponentModel.Category("Settings")]
		public double Scale 
		{
			get{return scale;}
			set{scale=value;}
		}
		#endregion
	
		#region Constructor
		public PyramidalBuilding(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			// Parent and offset are set first. Data of length 0 or 1 skips decoding and leaves
			// every field at its default.
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.PyramidalBuilding;
			if(objectName != string.Empty){name = objectName;}
			else{name = type.ToString();}
			compiler = FSCompiler.BGLComp;
		}
		#endregion
	
		#region Overrides
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode();
            // The outer element carries scale and the four texture numbers. CloseAttribute ends
            // its attribute list so the nested element can follow inside it.
            xml.OpenElement("GenericBuilding");
            // The inherited base block is included only for SDE output.
            if (fileType == FileType.SDE)
            {
                xml.Include(base.Code(compileVersion, fileType));
            }
            xml.Attribute("scale", scale);
            xml.Attribute("bottomTexture", bottomTexture);
            xml.Attribute("roofTexture", roofTexture);
            xml.Attribute("topTexture", topTexture);
            xml.CloseAttribute("windowTexture", windowTexture);

            // The nested element lists sizes in meters and index values in record order. Its last
            // attribute, textureIndexRoofZ, goes through CloseElement, the same way BiasVertex
            // ends its Vertex element.
            xml.OpenElement("PyramidalBuilding");
            xml.Attribute("sizeX", sizeX.Meters);
            xml.Attribute("sizeZ", sizeZ.Meters);
            xml.Attribute("sizeTopX", sizeTopX.Meters);
            xml.Attribute("sizeTopZ", sizeTopZ.Meters);
            xml.Attribute("sizeBottomY", sizeBottomY.Meters);
            xml.Attribute("textureIndexBottomX", textureIndexBottomX);
            xml.Attribute("textureIndexBottomZ", textureIndexBottomZ);
            xml.Attribute("sizeWindowY", sizeWindowY.Meters);
            xml.Attribute("textureIndexWindowX", textureIndexWindowX);
            xml.Attribute("textureIndexWindowY", textureIndexWindowY);
            xml.Attribute("textureIndexWindowZ", textureIndexWindowZ);
            xml.Attribute("sizeTopY", sizeTopY.Meters);
            xml.Attribute("textureIndexTopX", textureIndexTopX);
            xml.Attribute("textureIndexTopZ", textureIndexTopZ);
            xml.Attribute("textureIndexRoofX", textureIndexRoofX);
            xml.CloseElement("textureIndexRoofZ", textureIndexRoofZ);

            xml.CloseElement("GenericBuilding");
            return xml.Output;
        }
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			scale = BitConverter.ToSingle(rawBytes,0);
			// From byte 10 every field is a signed 16-bit value at consecutive even offsets, 10
			// through 48, so decoding reads up to byte 49. Sizes therefore become whole meters,
			// e.g. 25 at bytes 10–11 gives sizeX 25 m.
			sizeX.Meters = BitConverter.ToInt16(rawdata,10);
			sizeZ.Meters = BitConverter.ToInt16(rawdata,12);
			sizeTopX.Meters = BitConverter.ToInt16(rawdata,14);
			sizeTopZ.Meters = BitConverter.ToInt16(rawdata,16);
			// The fields come in groups, each texture number followed by its size and index
			// values: bottom at 18–24, window at 26–34, top at 36–42, roof at 44–48.
			bottomTexture = BitConverter.ToInt16(rawdata,18);
			sizeBottomY.Meters = BitConverter.ToInt16(rawdata,20);
			textureIndexBottomX = BitConverter.ToInt16(rawdata,22);
			textureIndexBottomZ = BitConverter.ToInt16(rawdata,24);
			windowTexture = BitConverter.ToInt16(rawdata,26);
			sizeWindowY.Meters = BitConverter.ToInt16(rawdata,28);
			textureIndexWindowX = BitConverter.ToInt16(rawdata,30);
			textureIndexWindowY = BitConverter.ToInt16(rawdata,32);
			textureIndexWindowZ = BitConverter.ToInt16(rawdata,34);
			topTexture = BitConverter.ToInt16(rawdata,36);
			sizeTopY.Meters = BitConverter.ToInt16(rawdata,38);
			textureIndexTopX = BitConverter.ToInt16(rawdata,40);
			textureIndexTopZ = BitConverter.ToInt16(rawdata,42);
			roofTexture = BitConverter.ToInt16(rawdata,44);
			textureIndexRoofX = BitConverter.ToInt16(rawdata,46);
			textureIndexRoofZ = BitConverter.ToInt16(rawdata,48);
		}
		#endregion
	}
}
