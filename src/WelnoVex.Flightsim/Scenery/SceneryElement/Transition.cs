using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	public class Transition : SceneryBase
	{
		#region Variables
		private TransitionType transitionType;
		/// <summary>
		/// First set from header byte 7, then replaced by the 16-bit count in the leg block header,
		/// so after decoding it reflects the leg block.
		/// </summary>
		private int legCount;

		private FixType fixType;
		
		private DMEArc dmeArc;

		private FSIdent fixIdent = new FSIdent();
		private FSRegion fixRegion = new FSRegion();
		private FSIdent airportIdent = new FSIdent();

		#endregion

		#region Properties
		[System.ComponentModel.Category("Description")]
		public double Altitude
		{
			get{return altitude.Value;}
			set{altitude.Value=value;}
		}
		#region Location
		[System.ComponentModel.Category("Location")]
		public string Region 
		{
			get{return fixRegion.ID;}
			set{fixRegion.ID = value;}
		}
		[System.ComponentModel.Category("Location")]
		public string AirportIdent 
		{
			get{return airportIdent.ID;}
			set{airportIdent.ID = value;}
		}
		#endregion
		#region Description
		[System.ComponentModel.Category("Description")]
		public string FixIdent 
		{
			get{return fixIdent.ID;}
			set{fixIdent.ID=value;}
		}
		
		[System.ComponentModel.Category("Description")]
		public FixType FixType 
		{
			get{return fixType;} 
			set{fixType=value;}
		}

		[System.ComponentModel.Category("Description")]
		public TransitionType TransitionType 
		{
			get{return transitionType;}
			set{transitionType = value;}
		}
		#endregion

		#region Debug
		[System.ComponentModel.Category("Debug")]
		public int LegCount 
		{
			get{return legCount;}
		}
		#endregion

		#endregion

		#region Constructors
		public Transition(string objectName,byte[] rawdata,int offset,SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);
			if(rawdata.Length > 1){Decompile(rawdata);}
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.Transition;
			Constructor(objectName);
			compiler = FSCompiler.BGLComp;
			isSortable = false;
			loadChildren();
		}
		/// <summary>
		/// Adds the two child kinds a transition may hold, DME arc before transition leg, and sets
		/// treeOrder to that same order.
		/// </summary>
		protected override void loadChildren()
		{
            base.loadChildren();
			children.Add(MetaDataFactory.New(SceneryObjectType.DmeArc,0,-1));
			children.Add(MetaDataFactory.New(SceneryObjectType.TransitionLeg,0,-1));
			treeOrder = SceneryObjectType.DmeArc + "," + SceneryObjectType.TransitionLeg;
		}
		#endregion

		#region Overrides
		public override string Code(FSVersion compileVersion,FileType fileType)
		{
			XmlCode xml = new XmlCode();
			xml.OpenElement("Transition");
			if(fileType == FileType.SDE){xml.Include(base.Code(compileVersion,fileType));}
			xml.Attribute("transitionType",transitionType.ToString());
			xml.Attribute("fixType",fixType.ToString());
			xml.Attribute("fixRegion",fixRegion.ID);
			xml.Attribute("fixIdent",fixIdent.ID);
			xml.CloseAttribute("altitude",altitude.Value,altitude.Format);
			// DME arcs are written before the TransitionLegs wrapper, whatever their position
			// among the legs in items.
			foreach(SceneryBase el in items)
			{
				if(el is DMEArc)
				{
					xml.Include(el.Code(compileVersion,fileType));
				}
			}
			xml.Include("<TransitionLegs>");
			foreach(SceneryBase el in items)
			{
				if(el is Leg)
				{
					xml.Include(el.Code(compileVersion,fileType));
				}
			}
			xml.CloseElement("TransitionLegs");
			xml.CloseElement("Transition");
			return xml.Output;
		}
        public override ObjectDraw Draw()
        {
            return base.Draw();
        }
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile(rawdata);
			// Header layout after the base decode: byte 6 is the transition type, byte 7 a leg
			// count, the dwords at 8 and 12 are bit-packed, and the float at 16 is the altitude in
			// meters.
			transitionType = (TransitionType)rawdata[6];
			legCount = rawdata[7];
			// The dword at 8 holds fixType in bits 0–4 and fixIdent in bits 5–31. The dword at 12
			// holds the region in bits 0–10 and the airport ident in bits 11–31.
			int t = BitConverter.ToInt32(rawdata,8);
			fixType = (FixType)BitMath.Unpack(t,0,4);
			fixIdent.Bgl = BitMath.Unpack(BitConverter.ToUInt32(rawdata,8),5,31);
			fixRegion.Bgl = (int)BitMath.Unpack(BitConverter.ToUInt32(rawdata,12),0,10);
			airportIdent.Bgl = BitMath.Unpack(BitConverter.ToUInt32(rawdata,12),11,31);
			altitude.Meters = BitConverter.ToSingle(rawdata,16);
			// pos is the read cursor. Without a DME arc, the leg block starts right after the
			// 20-byte header.
			int pos = 20;
			int size=16;
			// A DME transition puts a 16-byte arc at bytes 20–35 and moves the leg block to 36.
			// addOffset records the position and packing of each arc field, and the arc gets an
			// absolute offset of this.offset + 20.
			if(transitionType == TransitionType.DME)
			{
				this.addOffset("dmeIdent",20,DataType.DWord);
				this.addOffset("dmeRegion",24,DataType.PackedDWord,0,10);
				this.addOffset("dmeAirportIcao",24,DataType.PackedDWord,11,31);
				this.addOffset("radial",28,DataType.DWord);
				this.addOffset("distance",32,DataType.Float);
				size=16;
				dmeArc = new DMEArc("DmeArc",ByteArray.Get(rawdata,pos,size) ,offset + pos,this);
				items.Add(dmeArc);
				pos = 36;
			}
			// Leg block header: a 2-byte id at pos, a 4-byte size at pos+2, and a 2-byte count at
			// pos+6. The legs themselves begin at pos+8.
			this.addOffset("transtionLegId",pos,DataType.Word);
			this.addOffset("transitionLegSize",pos+2,DataType.DWord);
			this.addOffset("transitionLegCount",pos+6,DataType.Word);
			int id = BitConverter.ToInt16(rawdata,pos);
			// Any other id throws an exception, so the constructor never returns a partly decoded
			// transition.
			if(id != 47)
			{
				throw new Exception("Not found Transition Legs");
			}
			legCount = BitConverter.ToInt16(rawdata,pos+6);
			pos+=8;
			// Each leg is 44 bytes. A DME transition with 2 legs reads them at 44 and 88, a
			// non-DME one at 28 and 72, and each leg's offset adds this.offset.
			size = 44;
			for(int i=0;i<legCount;i++)
			{
				items.Add(new Leg(String.Empty,SceneryObjectType.TransitionLeg,ByteArray.Get(rawdata,pos,size),this.offset + pos,this));
				pos+= size;
			}
		}
		#endregion
	}
}
