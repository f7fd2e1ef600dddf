/*
 * Splits a taxiway-name table into fixed 8-byte TaxiwayName entries and writes them back by
 * joining each entry's XML, with no wrapping element. Each entry gets its zero-based position as
 * its index, and an absolute offset equal to this record's offset plus its byte position.
 */
using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class TaxiNameCollection : SceneryBase
	{
		#region Constructors
		public TaxiNameCollection(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.TaxiwayNames;
			// An empty objectName falls back to the type's name.
			if(objectName != string.Empty){name = objectName;}
			else{name = type.ToString();}
			compiler = FSCompiler.BGLComp;
		}
		#endregion

		#region Overrides
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode xml = new XmlCode();
			// No base SDE block and no wrapper are emitted: the output is only the children's XML,
			// and it is empty when items is empty.
			foreach(SceneryBase el in items){xml.Include(el.Code(compileVersion,fileType));}
			return xml.Output;
		}
		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			int index=0;
			// The count is a signed 16-bit value at byte 6. Entries start at byte 8, so entry i
			// sits at 8 + 8·i, e.g. the third entry at 24.
			int entryCount = BitConverter.ToInt16(rawdata,6);
			int pos = 8;
			int entrySize=8;
			for(int i=0;i<entryCount;i++)
			{
				TaxiwayName t = new TaxiwayName(String.Empty,index,ByteArray.Get(rawdata,pos,entrySize),this.offset + pos,this);
				items.Add(t);
				pos+=entrySize;
				index++;
			}
		}
		#endregion
	}
}
