using System;
using System.ComponentModel;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	[Serializable]
	public class TaxiwayPoint : SceneryBase
	{
		TaxiwayPointType taxipointType;
		ForwardReverse direction;
		FSDimension biasX = new FSDimension();
		FSDimension biasZ = new FSDimension();
		int index;
		
		#region Constructor
		public TaxiwayPoint(string objectName, int indexer, byte[] rawdata, int offset, SceneryBase parent) : base()
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName, indexer) ;
			if (rawdata.Length > 1) Decompile(rawdata);
		}

		void constructor(string objectName, int indexer)
		{
			this.index = indexer;
			type = SceneryObjectType.TaxiwayPoint;
			if (objectName != string.Empty) name = objectName;
			else name= type.ToString() + indexer.ToString(" ####");
			compiler = WelnoVex.Flightsim.Scenery.SceneryFile.FSCompiler.BGLComp;
		}

		#endregion

		
		#region Compiler
		public override string Code(FSVersion compileVersion, WelnoVex.Flightsim.Scenery.SceneryFile.FileType fileType)
		{
			XmlCode code = new XmlCode();
			code.OpenElement("TaxiwayPoint");
			if (fileType == WelnoVex.Flightsim.Scenery.SceneryFile.FileType.SDE)
				code.Include(base.Code(compileVersion, fileType));
			code.Attribute("index", this.index);
			code.Attribute("type", taxipointType.ToString());
			code.Attribute("orientation", direction.ToString());
			// A position of exactly 0,0 is taken to mean that no position is set, so the bias
			// values are written instead.
			if (latitude.Decimal == 0 && longitude.Decimal == 0)
			{
				code.Attribute("biasX", biasX.Value, biasX.Format);
				code.CloseElement("biasZ", biasZ.Value, biasZ.Format);
			}
			else
			{
				code.Attribute("lat", latitude.Decimal);
				code.CloseElement("lon", longitude.Decimal);
			}
			return code.Output;
		}
		#endregion

		#region Draw
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		#endregion

		#region Decompiler
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			// The type and orientation are single bytes at 0 and 1. Longitude at 4 and latitude at
			// 8 need a record of at least 12 bytes.
			taxipointType = (TaxiwayPointType) rawdata[0];
			direction = 	(ForwardReverse) rawdata[1];
			longitude.Bgl =	BitConverter.ToInt32(rawdata, 4);
			latitude.Bgl =	BitConverter.ToInt32(rawdata, 8);
			// This replaces the name from the constructor, including any objectName the caller
			// passed.
			name = "TaxiwayPoint " + index.ToString();
		}
		#endregion

		#region Get / Set

		[CategoryAttribute("Description")]
		public TaxiwayPointType PointType { get { return taxipointType; } set { taxipointType = value; } }
		[CategoryAttribute("Description")]
		public ForwardReverse Orientation { get { return direction; } set { direction = value; } }

		[CategoryAttribute("Location")]
		public string Latitude { get { return latitude.Value; } set { latitude.Value = value; } }
		[CategoryAttribute("Location")]
		public string Longitude { get { return longitude.Value; } set { longitude.Value = value; } }
		[CategoryAttribute("Location")]
		public double BiasX { get { return biasX.Value; } set { biasX.Value = value; } }
		[CategoryAttribute("Location")]
		public double BiasZ { get { return biasZ.Value; } set { biasZ.Value = value; } }
		[CategoryAttribute("Object")]
		public int Index { get { return index; } set { index = value; } }

		/// <summary>
		/// Returns the absolute value, so a southern latitude comes back positive and the
		/// hemisphere is lost.
		/// </summary>
		[
		Browsable(false)
		]
		public double DecimalLat { get { return Math.Abs(latitude.Decimal); } }
		/// <summary>
		/// Longitude is treated the same way: a western value comes back positive.
		/// </summary>
		[
		Browsable(false)
		]
		public double DecimalLon { get { return  Math.Abs(longitude.Decimal); } }
		#endregion

	}
}
