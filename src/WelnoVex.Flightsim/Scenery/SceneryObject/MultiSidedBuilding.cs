using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
	/// <summary>
	/// Holds a generic building with a body of several sides. Sizes are kept as FSDimension like
	/// the other buildings, and the XML output gets meters.
	/// </summary>
	[Serializable]
	public class MultiSidedBuilding : SceneryBase
	{
		#region Variables
		private int bottomTexture;
		private int roofTexture;
		private int topTexture;
		private int windowTexture;
		
		/// <summary>
		/// Starts at 1 so a building created without raw data writes a unit scale instead of zero.
		/// </summary>
		private double scale=1;
		private int buildingSides;
		private bool smoothing;
		private int textureIndexBottomX;
		private int textureIndexWindowX;
		private int textureIndexWindowY;
		private int textureIndexTopX;
		private int textureIndexRoofX;
		private int textureIndexRoofZ;
		/// <summary>
		/// Not held in the BGL record; the compiler asks for the attribute, so a fixed value is
		/// written.
		/// </summary>
		private int textureIndexRoofY = 256;
	
		private FSDimension sizeX = new FSDimension();
		private FSDimension sizeZ = new FSDimension();
		private FSDimension sizeBottomY = new FSDimension();
		private FSDimension sizeWindowY = new FSDimension();
		private FSDimension sizeTopY = new FSDimension();
		private FSDimension sizeRoofY = new FSDimension();
		#endregion
	
		#region Constructor
		/// <summary>
		/// A rawdata array of length 0 or 1 means a new, empty object. Only longer arrays are
		/// parsed, and the offsets read below assume the whole record is present.
		/// </summary>
		public MultiSidedBuilding(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.MultiSidedBuilding;
			if(objectName != string.Empty){name = objectName;}
			else{name = type.ToString();}
			compiler = FSCompiler.BGLComp;
		}
		#endregion
	
		#region Overrides
        /// <summary>
        /// Writes a GenericBuilding element that wraps one MultiSidedBuilding child. Base metadata
        /// is added only for SDE output, so plain XML keeps just the building attributes.
        /// </summary>
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode();
            xml.OpenElement("GenericBuilding");
            if (fileType == FileType.SDE)
            {
                xml.Include(base.Code(compileVersion, fileType));
            }
            xml.Attribute("scale", scale, false);
            xml.Attribute("bottomTexture", bottomTexture, false);
            xml.Attribute("roofTexture", roofTexture, false);
            xml.Attribute("topTexture", topTexture, false);
            xml.CloseAttribute("windowTexture", windowTexture);

            xml.OpenElement("MultiSidedBuilding");
            xml.Attribute("buildingSides", buildingSides, false);
            xml.Attribute("smoothing", smoothing, false);
            xml.Attribute("sizeX", sizeX.Meters, false);
            xml.Attribute("sizeZ", sizeZ.Meters, false);
            xml.Attribute("sizeBottomY", sizeBottomY.Meters, false);
            xml.Attribute("textureIndexBottomX", textureIndexBottomX, false);
            xml.Attribute("sizeWindowY", sizeWindowY.Meters, false);
            xml.Attribute("textureIndexWindowX", textureIndexWindowX, false);
            xml.Attribute("textureIndexWindowY", textureIndexWindowY, false);
            xml.Attribute("sizeTopY", sizeTopY.Meters, false);
            xml.Attribute("textureIndexTopX", textureIndexTopX, false);
            xml.Attribute("sizeRoofY", sizeRoofY.Meters, false);
            xml.Attribute("textureIndexRoofX", textureIndexRoofX, false);
            xml.Attribute("textureIndexRoofY", textureIndexRoofY, false);
            xml.CloseElement("textureIndexRoofZ", textureIndexRoofZ);

            xml.CloseElement("GenericBuilding");
            return xml.Output;
        }
		/// <summary>
		/// The layout is fixed: the side count and the smoothing flag are single bytes at 10 and
		/// 11, then offsets 12 to 42 each hold a little-endian 16-bit signed value, so a record
		/// shorter than 44 bytes makes BitConverter throw.
		/// </summary>
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			scale = BitConverter.ToSingle(rawBytes,0);
			buildingSides = rawdata[10];
			smoothing = rawdata[11] != 0;
			sizeX.Meters = BitConverter.ToInt16(rawdata,12);
			sizeZ.Meters = BitConverter.ToInt16(rawdata,14);
			bottomTexture = BitConverter.ToInt16(rawdata,16);
			sizeBottomY.Meters = BitConverter.ToInt16(rawdata,18);
			textureIndexBottomX = BitConverter.ToInt16(rawdata,20);
			windowTexture = BitConverter.ToInt16(rawdata,22);
			sizeWindowY.Meters = BitConverter.ToInt16(rawdata,24);
			textureIndexWindowX = BitConverter.ToInt16(rawdata,26);
			textureIndexWindowY = BitConverter.ToInt16(rawdata,28);
			topTexture = BitConverter.ToInt16(rawdata,30);
			sizeTopY.Meters = BitConverter.ToInt16(rawdata,32);
			textureIndexTopX = BitConverter.ToInt16(rawdata,34);
			roofTexture = BitConverter.ToInt16(rawdata,36);
			sizeRoofY.Meters = BitConverter.ToInt16(rawdata,38);
			textureIndexRoofX = BitConverter.ToInt16(rawdata,40);
			textureIndexRoofZ = BitConverter.ToInt16(rawdata,42);
		}
		#endregion
	}
}
