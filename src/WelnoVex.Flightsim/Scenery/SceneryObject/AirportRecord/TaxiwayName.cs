using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using System.Xml.Serialization;
using System.ComponentModel;
using WelnoVex.General;
using System.Data.SqlTypes;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	[Serializable]
	public class TaxiwayName : SceneryBase
	{
		private int		index;
		private string	taxiName;
		
		public TaxiwayName(string objectName, int indexer, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			this.constructor(objectName, indexer);
			if(rawdata.Length > 1)
			{
				this.Decompile(rawdata);
			}
		}

		private void constructor(string objectName, int indexer)
		{
			this.index	= indexer;
			this.type	= SceneryObjectType.TaxiwayName;
			// Only an empty string triggers the fallback, so a null objectName is stored as null.
			if(objectName != string.Empty)
			{
				this.name = objectName;
			}
			else
			{
				this.name = this.type.ToString();
			}
			this.compiler = FSCompiler.BGLComp;
		}

		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode	xml = new XmlCode(false);
			xml.OpenElement("TaxiName");
			if(fileType == FileType.SDE)
			{
				xml.Include(base.Code(compileVersion, fileType));
			}
			xml.Attribute("index", this.index, false);
			xml.CloseElement("name", this.taxiName);
			return xml.Output;
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			// BitConverter.ToString gives the hex text of bytes 0 to 7, and ConvertBitString
			// builds the name from that text; rawdata needs at least eight bytes.
			this.taxiName	= FSConvert.ConvertBitString(BitConverter.ToString(rawdata, 0, 8), true);
			this.name		= "TaxiName " + this.taxiName;
		}

		[Category("Description")]
		public int Index
		{
			set{ this.index = value; }
			get{ return this.index; }
		}

		[Category("Description")]
		public string TaxiName
		{
			set{ this.taxiName = value; }
			get{ return this.taxiName; }
		}
	}
}
