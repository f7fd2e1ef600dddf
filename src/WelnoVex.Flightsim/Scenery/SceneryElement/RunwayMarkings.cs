using System;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	/// <summary>
	/// Sets up the layout and display of markings on the runway. If 
	/// <c>ident</c> is not set then a Runway Number will not be placed to the start and 
	/// end of the runway, otherwise they are placed here.<br></br>
	/// If this subrecord isnt included then the Flight Sim defaults will apply.
	/// </summary>
	public class RunwayMarkings : SceneryBase
	{
		#region Fields

		ushort data;
		/// <summary>
		/// Helper used only to pull single flags out of the word held in data, by index.
		/// </summary>
		Flags flags = new Flags();

		bool alternateThreshold;
		bool alternateTouchdown;
		bool alternateFixedDistance;
		bool alternatePrecision;
		bool leadingZeroIdent;
		bool noThresholdEndArrows;
		bool edges;
		bool threshold;
		bool fixedDistance;
		bool touchdown;
		bool dashes;
		bool ident;
		bool precision;
		bool edgePavement;
		bool singleEnd;
		bool primaryClosed;
		bool secondaryClosed;
		bool primaryStol;
		bool secondaryStol;

		#endregion

		#region Construtor

		public RunwayMarkings(string objectName, SceneryBase parent)
		{
			this.parent = parent;
			constructor(objectName);
		}


		/// <summary>
		/// Class's default initializing routine goes here.
		/// </summary>
		/// <param name="objectName"></param>
		private void constructor(string objectName)
		{
			this.type = SceneryObjectType.RunwayMarkings;
			Constructor(objectName);
			this.compiler = FSCompiler.BGLComp;
		}
		#endregion

		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode rwycode = new XmlCode (false);
			rwycode.OpenElement("Markings");
			rwycode.Attribute("alternateThreshold", this.alternateThreshold, false);
			rwycode.Attribute("alternateTouchdown", this.alternateTouchdown, false);
			rwycode.Attribute("alternateFixedDistance", this.alternateFixedDistance, false);
			rwycode.Attribute("alternatePrecision", this.alternatePrecision, false);
			rwycode.Attribute("leadingZeroIdent", this.leadingZeroIdent, false);
			rwycode.Attribute("noThresholdEndArrows", this.noThresholdEndArrows, false);
			rwycode.Attribute("edges", this.edges, false);
			rwycode.Attribute("threshold", this.threshold, false);
			rwycode.Attribute("fixedDistance", this.fixedDistance, false);
			rwycode.Attribute("touchdown", this.touchdown, false);
			rwycode.Attribute("dashes", this.dashes, false);
			rwycode.Attribute("ident", this.ident, false);
			rwycode.Attribute("precision", this.precision, false);
			rwycode.Attribute("edgePavement", this.edgePavement, false);
			rwycode.Attribute("singleEnd", this.singleEnd, false);
			rwycode.Attribute("primaryClosed", this.primaryClosed, false);
			rwycode.Attribute("secondaryClosed", this.secondaryClosed, false);
			rwycode.Attribute("primaryStol", this.primaryStol, false);
			// secondaryStol goes through CloseElement, the call that also ends the element, so any
			// new attribute has to be written before this line.
			rwycode.CloseElement("secondaryStol", this.secondaryStol);
			return rwycode.Output;
			
		}

		public override ObjectDraw Draw()
		{
			throw new Exception("The method or operation is not implemented.");
		}

		/// <summary>
		/// Do not override this method!
		/// </summary>
		/// <param name="rawdata"></param>
		public override void Decompile(byte[] rawdata)
		{
			// The base decoding runs first; the flag reads below assume rawdata has at least four
			// bytes, otherwise BitConverter throws.
			base.Decompile (rawdata);
			// The first word carries sixteen flags at indexes 0 to 15, using the platform's byte
			// order.
			this.data = BitConverter.ToUInt16(rawdata, 0);
			this.edges = flags.Get(this.data, 0);
			this.threshold = flags.Get(this.data, 1);
			this.fixedDistance = flags.Get(this.data, 2);
			this.touchdown = flags.Get(this.data, 3);
			this.dashes = flags.Get(this.data, 4);
			this.ident = flags.Get(this.data, 5);
			this.precision = flags.Get(this.data, 6);
			this.edgePavement = flags.Get(this.data, 7);
			this.singleEnd = flags.Get(this.data, 8);
			this.primaryClosed = flags.Get(this.data, 9);
			this.secondaryClosed = flags.Get(this.data, 10);
			this.primaryStol = flags.Get(this.data, 11);
			this.secondaryStol = flags.Get(this.data, 12);
			// The three alternate flags sit at the top of the first word, with fixed distance at
			// index 14 ahead of touchdown at index 15. This order is not the one used in Code.
			this.alternateThreshold = flags.Get(this.data, 13);
			this.alternateFixedDistance = flags.Get(this.data, 14);
			this.alternateTouchdown = flags.Get(this.data, 15);

			// The second word at offset 2 contributes only indexes 5, 6 and 7. Its other indexes
			// are not read, and data keeps this word afterwards.
			this.data = BitConverter.ToUInt16(rawdata, 2);
			this.alternatePrecision = flags.Get(this.data, 5);
			this.leadingZeroIdent = flags.Get(this.data, 6);
			this.noThresholdEndArrows = flags.Get(this.data, 7);
		}

		#region Properties

		[System.ComponentModel.Category("Markings")]	
		public bool AlternateThreshold
		{
			get{return alternateThreshold;}
			set{alternateThreshold = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool AlternateTouchdown
		{
			get{return alternateTouchdown;}
			set{alternateTouchdown = value;}
		}

		[System.ComponentModel.Category("Markings")]	
		public bool AlternateFixedDistance
		{
			get{return alternateFixedDistance;}
			set{alternateFixedDistance = value;}
		}

		[System.ComponentModel.Category("Markings")]	
		public bool AlternatePrecision
		{
			get{return alternatePrecision;}
			set{alternatePrecision = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool LeadingZeroIdent
		{
			get{return leadingZeroIdent;}
			set{leadingZeroIdent = value;}
		}

		[System.ComponentModel.Category("Markings")]	
		public bool NoThresholdEndArrows
		{
			get{return noThresholdEndArrows;}
			set{noThresholdEndArrows = value;}
		}

		[System.ComponentModel.Category("Markings")]	
		public bool Edges
		{
			get{return edges;}
			set{edges = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool Threshold
		{
			get{return threshold;}
			set{threshold = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool FixedDistance
		{
			get{return fixedDistance;}
			set{fixedDistance = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool Touchdown
		{
			get{return touchdown;}
			set{touchdown = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool Dashes
		{
			get{return dashes;}
			set{dashes = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool Ident
		{
			get{return ident;}
			set{ident = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool Precision
		{
			get{return precision;}
			set{precision = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool EdgePavement
		{
			get{return edgePavement;}
			set{edgePavement = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool SingleEnd
		{
			get{return singleEnd;}
			set{singleEnd = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool PrimaryClosed
		{
			get{return primaryClosed;}
			set{primaryClosed = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool SecondaryClosed
		{
			get{return secondaryClosed;}
			set{secondaryClosed = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool PrimaryStol
		{
			get{return primaryStol;}
			set{primaryStol = value;}
		}


		[System.ComponentModel.Category("Markings")]	
		public bool SecondaryStol
		{
			get{return secondaryStol;}
			set{secondaryStol = value;}
		}
		#endregion

	}
}
