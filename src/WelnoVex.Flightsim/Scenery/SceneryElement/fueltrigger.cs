using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.General;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	/// <summary>
	/// Its children are the BiasVertex objects held in items, and loadChildren registers that child
	/// type.
	/// </summary>
	public class FuelTrigger : SceneryBase 
	{
		#region Fields (14) 

		/// <summary>
		/// Each availability field holds one 2-bit slot of the services word, taken in this field
		/// order: av073 is slot 0 and jet5 is slot 12.
		/// </summary>
		private FuelAvailability av073;
		private FuelAvailability av087;
		private FuelAvailability av100;
		private FuelAvailability av130;
		private FuelAvailability av145;
		private FuelAvailability mogas;
		private FuelAvailability jet;
		private FuelAvailability jeta;
		private FuelAvailability jeta1;
		private FuelAvailability jetap;
		private FuelAvailability jetb;
		private FuelAvailability jet4;
		private FuelAvailability jet5;
		private int vertexCount;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Initializes a new instance of the <see cref="FuelTrigger"/> class.
		/// </summary>
		/// <param name="objectName">Name of the object.</param>
		/// <param name="rawdata">The rawdata.</param>
		/// <param name="offset">The offset.</param>
		public FuelTrigger(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			this.constructor(objectName);
			// A raw array of zero or one byte skips decoding and leaves a blank trigger with every
			// fuel at zero and no vertices; a null array throws here.
			if (rawdata.Length > 1) this.Decompile(rawdata);
		}

		#endregion Constructors 

		#region Methods (6) 

		/// <summary>
		/// The type is set before the base Constructor is called, and loadChildren runs last so
		/// that the child list exists when it is filled.
		/// </summary>
		private void constructor(string objectName)
		{
			this.type = SceneryObjectType.FuelTrigger;
			this.Constructor(objectName);
			this.compiler = FSCompiler.BGLComp;
			this.loadChildren();
		}

		protected override void loadChildren() 
		{
			base.loadChildren ();
			// Registers BiasVertex as the one child type this element accepts; treeOrder names the
			// same type.
			this.children.Add(MetaDataFactory.New(SceneryObjectType.BiasVertex, 3, -1));
			this.treeOrder = "BiasVertex";
		}

		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			// Only the fuel blocks below set this flag, so the vertex children cannot make the
			// method return text on their own.
			bool hasFuel = false;
            XmlCode returnVal = new XmlCode(false);
            #region Services
			// Every fuel block has the same shape: a zero value is skipped, and a nonzero value
			// writes one Fuel entry with its grade label and the value's enum name. Entries come
			// out in slot order, from 73 through JET5.
			if (this.av073 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "73", false);
                returnVal.CloseElement("availability", this.av073.ToString());
			}
			if (this.av087 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "87", false);
                returnVal.CloseElement("availability", this.av087.ToString());
			}
			if (this.av100 != 0)
			{		
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "100", false);
                returnVal.CloseElement("availability", this.av100.ToString());
			}
			if (this.av130 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "130", false);
                returnVal.CloseElement("availability", this.av130.ToString());
			}
			if (this.av145 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "145", false);
                returnVal.CloseElement("availability", this.av145.ToString());
			}
			if (this.mogas != 0)
			{

				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "MOGAS", false);
                returnVal.CloseElement("availability", this.mogas.ToString());
			}
			if (this.jet != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JET", false);
                returnVal.CloseElement("availability", this.jet.ToString());
			}
			if (this.jeta != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JETA", false);
                returnVal.CloseElement("availability", this.jeta.ToString());
			}
			if (this.jeta1 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JETA1", false);
                returnVal.CloseElement("availability", this.jeta1.ToString());
			}
			if (this.jetap != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JETAP", false);
                returnVal.CloseElement("availability", this.jetap.ToString());
			}
			if (this.jetb != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JETB", false);
                returnVal.CloseElement("availability", this.jetb.ToString());
			}
			if (this.jet4 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JET4", false);
                returnVal.CloseElement("availability", this.jet4.ToString());
			}
			if (this.jet5 != 0)
			{
				hasFuel = true;
                returnVal.OpenElement("Fuel");
                returnVal.Attribute("type", "JET5", false);
                returnVal.CloseElement("availability", this.jet5.ToString());
			}
			#endregion Services
            // Vertex code is appended after all the fuel entries, in the order the children appear
            // in items.
            foreach (SceneryBase theChild in this.items)
            {
                returnVal.Include(theChild.Code(compileVersion, fileType));
            }
			// When every fuel is zero, nothing is returned, even if vertices exist. This holds
			// because only the fuel blocks set hasFuel.
			if (! hasFuel) return string.Empty;
            return returnVal.Output;
		}

		public override ObjectDraw Draw()
		{
			return base.Draw();
		}

		public override void Decompile(byte[] rawdata)
		{
			// The base class decodes first, then services and vertices; all offsets below are
			// relative to the start of rawdata.
			base.Decompile(rawdata);

			this.getServices(rawdata);
			this.vertexCount = BitConverter.ToInt32(rawdata, 4);

			// Vertex blocks start right after the 4-byte services word and the 4-byte count. For
			// example, a count of 3 reads vertices at bytes 8, 16 and 24, and the children get
			// file offsets offset+8, offset+16 and offset+24.
			int x = 8;
			SceneryBase theChild;
			for (int i = 0; i < this.vertexCount; i++)
			{
				theChild = ObjectFactory.New(
					SceneryObjectType.BiasVertex, 
					"Vertex " + i.ToString(), 
					ByteArray.Get(rawdata, x, 8),
					this.offset + x,
					this);
				this.items.Add(theChild);
				x += 8;
			}
		}

		private void getServices(byte[] rawdata)
		{
			// The services word packs two bits per grade, with grade n in bits 2n and 2n+1;
			// thirteen grades use bits 0 to 25.
			uint t = BitConverter.ToUInt32(rawdata, 0);
			FuelAvailability[] a = new FuelAvailability[13];
			int mask = 3;
			int masked;
			// The mask moves two bits left on each pass. For example, if t is 0x30, then on pass 2
			// the mask is 0x30, masked is 0x30, and shifting right by 4 gives 3 for av100.
			for (int bit = 0; bit < 13; bit++)
			{
				masked = (int)((long)t & mask);
				if (masked != 0)
				{
					// The masked bits are shifted back down so the stored value is 0 to 3, not the
					// bits at their original position. Zero slots skip this step and keep the
					// array's default of 0.
					masked = masked >> (bit * 2);
					a[bit] = (FuelAvailability)masked;
				}
				mask = mask << 2;
			}

			this.av073 = a[00];
			this.av087 = a[01];
			this.av100 = a[02];
			this.av130 = a[03];
			this.av145 = a[04];
			this.mogas = a[05];
			this.jet   = a[06];
			this.jeta  = a[07];
			this.jeta1 = a[08];
			this.jetap = a[09];
			this.jetb  = a[10];
			this.jet4  = a[11];
			this.jet5  = a[12];
		}

		#endregion Methods 

		#region Properties (13) 

		/// <summary>
		/// The setters take any value without checking it; Code compares each value only against
		/// zero and prints the enum name.
		/// </summary>
		[System.ComponentModel.Category("Services")]
		public FuelAvailability AV073
		{
			get {return this.av073;}
			set {this.av073 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability AV087
		{
			get {return this.av087;}
			set {this.av087 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability AV100
		{
			get {return this.av100;}
			set {this.av100 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability AV130
		{
			get {return this.av130;}
			set {this.av130 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability AV145
		{
			get {return this.av145;}
			set {this.av145 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability MOGAS
		{
			get {return this.mogas;}
			set {this.mogas = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JET
		{
			get {return this.jet;}
			set {this.jet = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JETA
		{
			get {return this.jeta;}
			set {this.jeta = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JETA1
		{
			get {return this.jeta1;}
			set {this.jeta1 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JETAP
		{
			get {return this.jetap;}
			set {this.jetap = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JETB
		{
			get {return this.jetb;}
			set {this.jetb = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JET4
		{
			get {return this.jet4;}
			set {this.jet4 = value;}
			
		}

		[System.ComponentModel.Category("Services")]
		public FuelAvailability JET5
		{
			get {return this.jet5;}
			set {this.jet5 = value;}
			
		}

		#endregion Properties 
	}
}
