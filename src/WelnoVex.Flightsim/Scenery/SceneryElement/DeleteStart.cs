/*
 * Holds a DeleteStart scenery element for one runway start and writes it as XML. Code emits the
 * start type, runway number and designator as enum names. Those three values are set only through
 * the properties, so they stay at their enum defaults until assigned.
 */
using System;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
	internal class DeleteStart : SceneryBase
	{
		public DeleteStart(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;

			constructor(objectName);

			if(rawdata.Length>1) Decompile(rawdata);
			
		}
		private void constructor(string objectName)
		{
			type = SceneryObjectType.DeleteStart;
			Constructor(objectName);

			compiler = FSCompiler.BGLComp;
		}
		/*------------------------------------------------------------------------------------------------*/	
		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode xml = new XmlCode(false);
			xml.OpenElement("DeleteStart");
			// Base XML is included only for SDE output, so other file types get just the
			// DeleteStart attributes.
			if(fileType==FileType.SDE) xml.Include(base.Code(compileVersion, fileType));

			xml.Attribute("type", startType.ToString(), false);
			xml.Attribute("number", runwayNumber.ToString(), false);
			xml.CloseElement("designator", runwayDesignator.ToString());

			return xml.Output;
		}
		/*------------------------------------------------------------------------------------------------*/	
		public override void Decompile(byte[] rawdata)
		{
		}
		[System.ComponentModel.Category("Data")]
		public StartType StartType
		{
			get{return startType;}
			set{startType = value;}
		}
		[System.ComponentModel.Category("Data")]
		public RunwayNumber Number
		{
			get{return runwayNumber;}
			set{runwayNumber = value;}
		}
		[System.ComponentModel.Category("Data")]
		public RunwayDesignator Designator
		{
			get{return runwayDesignator;}
			set{runwayDesignator = value;}
		}

		private StartType startType;
		private RunwayNumber runwayNumber;
		private RunwayDesignator runwayDesignator;
	}
}
