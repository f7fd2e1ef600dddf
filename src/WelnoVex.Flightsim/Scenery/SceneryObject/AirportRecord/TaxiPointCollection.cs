using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.General;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class TaxiPointCollection : SceneryBase
	{
		#region Constructors
		public TaxiPointCollection(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
            type = SceneryObjectType.TaxiwayPoints;
			if(objectName != string.Empty){name = objectName;}
			else{name = type.ToString();}
			compiler = FSCompiler.BGLComp;
            // Declares TaxiwayPoint as the only child kind and as the tree order.
            children.Add(MetaDataFactory.New(SceneryObjectType.TaxiwayPoint, 0, -1));
            treeOrder = SceneryObjectType.TaxiwayPoint.ToString();
		}
		#endregion

		#region Overrides
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode xml = new XmlCode();
			if(fileType == FileType.SDE){xml.Include(base.Code(compileVersion,fileType));}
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
			// The box is seeded from the first point and only widened by later ones. With zero
			// entries the untouched default box is still assigned to the parent, replacing any
			// earlier box.
			FSBoundingBox bb = new FSBoundingBox();
			int index=0;
			int entryCount = BitConverter.ToInt16(rawdata,6);
			int pos = 8;
			// Entry i starts at 8 + 12·i, e.g. the third entry at 32. Each point also receives its
			// zero-based index and an absolute offset.
			int entrySize=12;
			for(int i=0;i<entryCount;i++)
			{
				TaxiwayPoint t = new TaxiwayPoint(String.Empty,index,ByteArray.Get(rawdata,pos,entrySize),this.offset + pos,this);
				if(i==0)
				{
					bb.LatMin = t.DecimalLat;
					bb.LatMax = t.DecimalLat;
					bb.LonMax = t.DecimalLon;
					bb.LonMin = t.DecimalLon;
				}
				else
				{
					if(t.DecimalLat < bb.LatMin){bb.LatMin = t.DecimalLat;}
					if(t.DecimalLat > bb.LatMax){bb.LatMax = t.DecimalLat;}
					if(t.DecimalLon < bb.LonMin){bb.LonMin = t.DecimalLon;}
					if(t.DecimalLon > bb.LonMax){bb.LonMax = t.DecimalLon;}
				}
				items.Add(t);
				pos+=entrySize;
				index++;
			}
			parent.BoundingBox=bb;
		}
		#endregion
	}
}
