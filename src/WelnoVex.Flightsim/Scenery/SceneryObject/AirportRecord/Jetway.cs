using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class Jetway : SceneryBase
	{
		int parkingNumber;
		ParkingName gateName;

		#region Contructor
		/// <summary>
		/// Input of one byte or fewer creates an empty jetway with no embedded object.
		/// </summary>
		public Jetway(string objectName, byte[] rawdata, int offset, SceneryBase parent) : base()
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if (rawdata.Length > 1) Decompile(rawdata);
		}

		void constructor(string objectName)
		{
			type = SceneryObjectType.Jetway;
			// An empty objectName falls back to the type name, here "Jetway".
			if (objectName != string.Empty) name = objectName;
			else name= type.ToString();
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
			loadChildren();
		}

		#endregion

		#region combobox
		protected override void loadChildren()
		{
			base.loadChildren ();
			// Adds metadata for the one SceneryObject child kind, which is passed the arguments 1
			// and 1.
			children.Add(WelnoVex.Flightsim.Common.MetaDataFactory.New(SceneryObjectType.SceneryObject, 1, 1));
			treeOrder = "LibraryObject";
		}

		#endregion

		#region FSDK Generator
		public override string Code(FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			WelnoVex.Flightsim.Common.XmlCode code = new XmlCode();
			code.OpenElement("Jetway");
			if (fileType == WelnoVex.Flightsim.Scenery.SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("gateName", gateName.ToString());
			// CloseAttribute writes the last attribute. The item code follows it, and
			// CloseElement("Jetway") ends the element, so this order must hold.
			code.CloseAttribute("parkingNumber", parkingNumber);
			foreach(SceneryBase item in items)
				code.Include(item.Code(compileVersion, fileType));
			code.CloseElement("Jetway");
			return code.Output;
		}
		#endregion

		#region Draw
		public override ObjectDraw Draw()
		{
			return base.Draw ();
		}
		#endregion

		#region Decompiler
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			short type = BitConverter.ToInt16(rawdata, 0);
			// Declared record length, used below to limit how many bytes go to the embedded
			// object.
			int length = BitConverter.ToInt32(rawdata, 2);
			parkingNumber = BitConverter.ToInt16(rawdata, 6);
			gateName = (ParkingName) BitConverter.ToInt16(rawdata, 8);
			// 10 unknown
			short horzRad = BitConverter.ToInt16(rawdata, 14);
			// The object's length is capped by the real buffer and is never negative. For example,
			// a length of 100 with a 90-byte buffer gives 90 - 14 = 76 bytes, and a length below
			// 14 gives 0.
			int objectLength = Math.Max(0, Math.Min(length, rawdata.Length) - 14);
			// The child's offset is this record's offset plus 14, so its position stays absolute
			// within the file.
			SceneryObject obj = new SceneryObject("Object",SceneryObjectType.LibraryObject, ByteArray.Get(rawdata, 14, objectLength), this.offset+14, this);
			items.Add(obj);
			// The name is rebuilt after decoding and replaces any name passed to the constructor.
			this.name = "Jetway " + gateName.ToString() + " " + parkingNumber.ToString();
		}
		#endregion

        #region Get / Set
		public int ParkingNumber { get { return parkingNumber; } set { parkingNumber = value; } }
		public ParkingName GateName { get { return gateName; } set { gateName = value; } }
		#endregion
	}
}
