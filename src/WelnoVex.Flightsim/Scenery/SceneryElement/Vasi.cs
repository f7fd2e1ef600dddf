using System;
using System.Xml.Serialization;
using System.ComponentModel;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class Vasi : SceneryBase
	{
		private VasiLocation	vasiLocation;
		private string			end;
		private string			side;
		private VasiType		vasiType;
		private FSDimension		biasX		= new FSDimension();
		private FSDimension		biasZ		= new FSDimension();
		private FSDimension		spacing		= new FSDimension();
		private float			pitch;
		private RunwayEnd		runwayEnd;
		private LeftRight		runwaySide;


		public Vasi(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			this.constructor(objectName);
			// An array of zero or one byte skips decoding, so every field keeps its default and
			// the three dimensions stay as freshly created FSDimension objects.
			if(rawdata.Length > 1)
			{
				this.Decompile(rawdata);
			}
		}

		private void constructor(string objectName)
		{
			this.type = SceneryObjectType.Vasi;
			this.Constructor(objectName);
			this.compiler = FSCompiler.BGLComp;
		}

		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode	xml = new XmlCode(false);
			xml.OpenElement("Vasi");
			if(fileType == FileType.SDE)
			{
				xml.Include(base.Code(compileVersion, fileType));
			}
			// End and side come from runwayEnd and runwaySide, which getNames or the property
			// setters fill in; vasiLocation itself is never written out.
			xml.Attribute("end", this.runwayEnd.ToString(), false);
			xml.Attribute("type", this.vasiType.ToString(), false);
			xml.Attribute("side", this.runwaySide.ToString(), false);
			xml.Attribute("biasX", this.biasX.Value, this.biasX.Format, false);
			xml.Attribute("biasZ", this.biasZ.Value, this.biasZ.Format, false);
			xml.Attribute("spacing", this.spacing.Value, this.spacing.Format, false);
			xml.CloseElement("pitch", this.pitch);
			return xml.Output;
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			// Layout read here: a short location code at 0, a short type at 6, and floats at 8,
			// 12, 16 and 20, so rawdata must hold at least 24 bytes; this method does not read
			// bytes 2 to 5.
			this.vasiLocation = (VasiLocation)BitConverter.ToInt16(rawdata, 0);
			// getNames switches on vasiLocation, so it has to run after the location is read.
			this.getNames();
			this.vasiType = (VasiType)BitConverter.ToInt16(rawdata, 6);
			// The bias and spacing values are stored in meters, and Code later emits them through
			// each dimension's Value and Format.
			this.biasX.Meters = BitConverter.ToSingle(rawdata, 8);
			this.biasZ.Meters = BitConverter.ToSingle(rawdata, 12);
			this.spacing.Meters = BitConverter.ToSingle(rawdata, 16);
			this.pitch = BitConverter.ToSingle(rawdata, 20);
		}

		private void getNames()
		{
			switch(this.vasiLocation)
			{
				case VasiLocation.PRIMARY_LEFT:
					this.name = "Vasi Primary";
					this.runwayEnd = RunwayEnd.PRIMARY;
					this.runwaySide = LeftRight.LEFT;
					break;

				case VasiLocation.PRIMARY_RIGHT:
					this.name = "Vasi Primary";
					this.runwayEnd = RunwayEnd.PRIMARY;
					this.runwaySide = LeftRight.RIGHT;
					break;

				case VasiLocation.SECONDARY_LEFT:
					this.name = "Vasi Secondary";
					this.runwayEnd = RunwayEnd.SECONDARY;
					this.runwaySide = LeftRight.LEFT;
					break;

				case VasiLocation.SECONDARY_RIGHT:
					this.name = "Vasi Secondary";
					this.runwayEnd = RunwayEnd.SECONDARY;
					this.runwaySide = LeftRight.RIGHT;
					break;

				// For an unrecognised code only the name changes, and runwayEnd and runwaySide
				// keep whatever values they already had.
				default:
					this.name = "Vasi Unknown Location";
					break;
			}
		}

		/// <summary>
		/// There is no setter, so changing RunwayEnd or RunwaySide does not update this value.
		/// </summary>
		[Browsable(false)]
		public VasiLocation Location
		{
			get{ return this.vasiLocation; }
		}

		[Category("Description")]
		public VasiType VasiType
		{
			set{ this.vasiType = value; }
			get{ return this.vasiType; }
		}

		[Category("Description")]
		public double BiasX
		{
			set{ this.biasX.Value = value; }
			get{ return this.biasX.Value; }
		}

		[Category("Description")]
		public double BiasZ
		{
			set{ this.biasZ.Value = value; }
			get{ return this.biasZ.Value; }
		}

		[Category("Description")]
		public double Spacing
		{
			set{ this.spacing.Value = value; }
			get{ return this.spacing.Value; }
		}

		[Category("Description")]
		public float Pitch
		{
			set{ this.pitch = value; }
			get{ return this.pitch; }
		}
		[Category("Description")]
		public RunwayEnd RunwayEnd
		{
			set{ this.runwayEnd = value; }
			get{ return this.runwayEnd; }
		}
		[Category("Description")]
		public LeftRight RunwaySide
		{
			set{ this.runwaySide = value; }
			get{ return this.runwaySide; }
		}
	}
}
