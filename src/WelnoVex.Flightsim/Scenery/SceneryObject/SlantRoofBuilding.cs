using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    /// <summary>
    /// Serializable lets .NET serialization copy the instance, which requires every field's type,
    /// FSDimension included, to be serializable too.
    /// </summary>
    [Serializable]
	public class SlantRoofBuilding : SceneryBase
	{
		/// <summary>
		/// Read as a 4-byte float at offset 0 and widened to double; bytes 4 to 7 are not read by
		/// this class.
		/// </summary>
		double scale;
		int bottomTexture;
		int roofTexture;
		int topTexture;
		int windowTexture;
		/// <summary>
		/// The dimension fields are created inline so the size properties can be read and set even
		/// when decoding is skipped.
		/// </summary>
		FSDimension sizeX = new FSDimension();
		FSDimension sizeZ = new FSDimension();
		FSDimension sizeBottomY = new FSDimension();
		FSDimension sizeWindowY = new FSDimension();
		FSDimension sizeTopY = new FSDimension();
		BuildingRoof roofType = BuildingRoof.SLANT;
		/// <summary>
		/// Texture index fields hold signed 16-bit record values widened to int; a setter can store
		/// values outside that range, and Code writes them as given.
		/// </summary>
		int textureIndexBottomX;
		int textureIndexBottomZ;
		int textureIndexWindowX;
		int textureIndexWindowY;
		int textureIndexWindowZ;
		int textureIndexTopX;
		int textureIndexTopZ;
		int textureIndexRoofX;
		int textureIndexRoofZ;
		FSDimension sizeRoofY = new FSDimension();
		int textureIndexGableY;
		int gableTexture;
		int textureIndexGableZ;
		int faceTexture;
		int textureIndexFaceX;
		int textureIndexFaceY;
		/// <summary>
		/// Not read from the record, so it stays zero unless its property sets it.
		/// </summary>
		int textureIndexRoofY;

		#region Construction

		/// <summary>
		/// A rawdata of zero or one byte skips decoding and leaves every field at its default, with
		/// the roof type SLANT.
		/// </summary>
		public SlantRoofBuilding(string objectName, byte[] rawdata, int offset, SceneryBase parent) 
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			// A null rawdata throws here, since Length is read before any check.
			if (rawdata.Length > 1) Decompile(rawdata);

		}

		void constructor(string objectName)
		{
			type = SceneryObjectType.SlantRoofBuilding;
			// An empty name falls back to the enum name of the type; a null name is not equal to
			// string.Empty and is stored as null.
			if (objectName != string.Empty) name = objectName;
			else name= type.ToString();
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}
		#endregion

		#region BGL De-Compiler
		/// <summary>
		/// The field order here follows the record layout, not the order of the attributes written
		/// by Code; keep both in step by name.
		/// </summary>
		public override void Decompile(byte[] rawdata)
		{
			// The base class decodes first; scale is then read from rawBytes, so its value depends
			// on what rawBytes holds after this call.
			base.Decompile (rawdata);
			scale = BitConverter.ToSingle(rawBytes, 0);
			// All remaining fields are 16-bit little-endian values at fixed offsets from 8 to 58,
			// so a record shorter than 60 bytes throws.
			roofType = (BuildingRoof) BitConverter.ToInt16(rawdata, 8);
			// Sizes come from signed 16-bit values, so a stored 0xFFFF becomes -1 meters.
			sizeX.Meters = BitConverter.ToInt16(rawdata, 10);
			sizeZ.Meters = BitConverter.ToInt16(rawdata, 12);
			bottomTexture= BitConverter.ToInt16(rawdata, 14);
			sizeBottomY.Meters= BitConverter.ToInt16(rawdata, 16);
			textureIndexBottomX = BitConverter.ToInt16(rawdata, 18);
			textureIndexBottomZ = BitConverter.ToInt16(rawdata, 20);
			windowTexture = BitConverter.ToInt16(rawdata, 22);
			sizeWindowY.Meters = BitConverter.ToInt16(rawdata, 24); 
			textureIndexWindowX = BitConverter.ToInt16(rawdata, 26); 
			textureIndexWindowY = BitConverter.ToInt16(rawdata, 28); 
			textureIndexWindowZ = BitConverter.ToInt16(rawdata, 30); 
			topTexture = BitConverter.ToInt16(rawdata, 32);
			sizeTopY.Meters = BitConverter.ToInt16(rawdata, 34);
			textureIndexTopX = BitConverter.ToInt16(rawdata, 36);
			textureIndexTopZ = BitConverter.ToInt16(rawdata, 38);
			roofTexture = BitConverter.ToInt16(rawdata, 40);	
			textureIndexRoofX = BitConverter.ToInt16(rawdata, 42);
			textureIndexRoofZ = BitConverter.ToInt16(rawdata, 44);
			sizeRoofY.Meters = BitConverter.ToInt16(rawdata, 46);
			textureIndexGableY = BitConverter.ToInt16(rawdata, 48);	
			gableTexture = BitConverter.ToInt16(rawdata, 50);	
			textureIndexGableZ = BitConverter.ToInt16(rawdata, 52);	
			faceTexture = BitConverter.ToInt16(rawdata, 54);	
			textureIndexFaceX = BitConverter.ToInt16(rawdata, 56);
			textureIndexFaceY = BitConverter.ToInt16(rawdata, 58);
		}
		#endregion

		#region Code
		public override string Code(FSVersion compileVersion, SceneryFile.FileType fileType)
		{
			XmlCode code = new XmlCode();
			// GenericBuilding carries the texture attributes and is closed after windowTexture so
			// RectangularBuilding nests inside it.
			code.OpenElement("GenericBuilding");
			// Only SDE output carries the base class's own code, placed inside GenericBuilding
			// ahead of its attributes.
			if (fileType == SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("scale", scale);
			code.Attribute("bottomTexture", bottomTexture);
			code.Attribute("roofTexture", roofTexture);
			code.Attribute("topTexture", topTexture);
			code.CloseAttribute("windowTexture", windowTexture);
			code.OpenElement("RectangularBuilding");
			// The roof type is written by its enum name, not its number.
			code.Attribute("roofType", roofType.ToString());
			code.Attribute("sizeX", sizeX.Meters);
			code.Attribute("sizeZ", sizeZ.Meters);
			code.Attribute("sizeBottomY", sizeBottomY.Meters);
			code.Attribute("textureIndexBottomX", textureIndexBottomX);
			code.Attribute("textureIndexBottomZ", textureIndexBottomZ);
			code.Attribute("sizeWindowY", sizeWindowY.Meters);
			code.Attribute("textureIndexWindowX", textureIndexWindowX);
			code.Attribute("textureIndexWindowY", textureIndexWindowY);
			code.Attribute("textureIndexWindowZ", textureIndexWindowZ);
			code.Attribute("sizeTopY", sizeTopY.Meters);
			code.Attribute("textureIndexTopX", textureIndexTopX);
			code.Attribute("textureIndexTopZ", textureIndexTopZ);
			code.Attribute("textureIndexRoofX", textureIndexRoofX);
			code.Attribute("textureIndexRoofZ", textureIndexRoofZ);
			code.Attribute("sizeRoofY", sizeRoofY.Meters);
			// gableTexture is written before textureIndexGableY, the reverse of the record order;
			// XML gives attribute order no meaning.
			code.Attribute("gableTexture", gableTexture);
			code.Attribute("textureIndexGableY", textureIndexGableY);
			code.Attribute("textureIndexGableZ", textureIndexGableZ);
			code.Attribute("faceTexture", faceTexture);
			code.Attribute("textureIndexFaceX", textureIndexFaceX);
			// The last attribute also closes RectangularBuilding, so textureIndexRoofY is never
			// written even though it has a property.
			code.CloseElement("textureIndexFaceY", textureIndexFaceY);
			// Closing GenericBuilding after RectangularBuilding keeps the two elements properly
			// nested in the output.
			code.CloseElement("GenericBuilding");
			return code.Output;
		}
		#endregion

		#region Drawing
		public override WelnoVex.Flightsim.Scenery.SceneryObject.ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		
		}
		#endregion

		#region Get / Set

		/// <summary>
		/// CategoryAttribute groups properties in a property grid; Roof gathers the roof, gable and
		/// face values.
		/// </summary>
		[CategoryAttribute("Roof")]
		public double SizeRoofY { get { return sizeRoofY.Value; } set { sizeRoofY.Value = value; } }
		[CategoryAttribute("Roof")]
		public int TextureIndexGableY { get { return textureIndexGableY; } set { textureIndexGableY = value; } }
		[CategoryAttribute("Roof")]
		public int GableTexture { get { return gableTexture; } set { gableTexture = value; } }

		[CategoryAttribute("Roof")]
		public int TextureIndexGableZ { get { return textureIndexGableZ; } set { textureIndexGableZ = value; } }
		[CategoryAttribute("Roof")]
		public int FaceTexture { get { return faceTexture; } set { faceTexture = value; } }
		[CategoryAttribute("Roof")]
		public int TextureIndexFaceX { get { return textureIndexFaceX; } set { textureIndexFaceX = value; } }
		[CategoryAttribute("Roof")]
		public int TextureIndexFaceY { get { return textureIndexFaceY; } set { textureIndexFaceY = value; } }
		[CategoryAttribute("Roof")]
		public int TextureIndexRoofY { get { return textureIndexRoofY; } set { textureIndexRoofY = value; } }
		/// <summary>
		/// With no setter, the grid shows Scale as read-only.
		/// </summary>
		[CategoryAttribute("Settings")]
		public double Scale { get { return this.scale; } }
		[CategoryAttribute("Bottom")]
		public int BottomTexture { get { return bottomTexture; } set { bottomTexture = value; } }
		[CategoryAttribute("Roof")]
		public int RoofTexture { get { return roofTexture; } set { roofTexture = value; } }
		[CategoryAttribute("Top")]
		public int TopTexture { get { return topTexture; } set { topTexture = value; } }
		[CategoryAttribute("Window")]
		public int WindowTexture { get { return windowTexture; } set { windowTexture = value; } }
		/// <summary>
		/// Size properties cast the dimension's double Value to int, which drops the fraction, so
		/// 12.7 reads back as 12; SizeRoofY returns the double unchanged.
		/// </summary>
		[CategoryAttribute("Settings")]
		public int SizeX { get { return (int) sizeX.Value; } set { sizeX.Value = value; } }
		[CategoryAttribute("Settings")]
		public int SizeZ { get { return (int) sizeZ.Value; } set { sizeZ.Value = value; } }
		[CategoryAttribute("Bottom")]
		public int SizeBottomY { get { return (int) sizeBottomY.Value; } set { sizeBottomY.Value = value; } }
		[CategoryAttribute("Bottom")]
		public int TextureIndexBottomX { get { return textureIndexBottomX; } set { textureIndexBottomX = value; } }
		[CategoryAttribute("Window")]
		public int SizeWindowY { get { return (int) sizeWindowY.Value; } set { sizeWindowY.Value = value; } }
		[CategoryAttribute("Window")]
		public int TextureIndexWindowX { get { return textureIndexWindowX; } set { textureIndexWindowX = value; } }
		[CategoryAttribute("Window")]
		public int TextureIndexWindowY { get { return textureIndexWindowY; } set { textureIndexWindowY = value; } }
		[CategoryAttribute("Window")]
		public int TextureIndexWindowZ { get { return textureIndexWindowZ; } set { textureIndexWindowZ = value; } }
		[CategoryAttribute("Top")]
		public int SizeTopY { get { return (int) sizeTopY.Value; } set { sizeTopY.Value = value; } }
		[CategoryAttribute("Top")]
		public int TextureIndexTopX { get { return textureIndexTopX; } set { textureIndexTopX = value; } }
		[CategoryAttribute("Top")]
		public int TextureIndexTopZ { get { return textureIndexTopZ; } set { textureIndexTopZ = value; } }
		[CategoryAttribute("Roof")]
		public int TextureIndexRoofX { get { return textureIndexRoofX; } set { textureIndexRoofX = value; } }
		[CategoryAttribute("Roof")]
		public int TextureIndexRoofZ { get { return textureIndexRoofZ; } set { textureIndexRoofZ = value; } }
		/// <summary>
		/// A building keeps SLANT here unless a decoded record says otherwise, since this property
		/// cannot change it.
		/// </summary>
		[CategoryAttribute("Roof")]
		public BuildingRoof RoofType { get { return roofType; } }

		#endregion
	}
}
