using System;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
	{
	/// <summary>
	/// Summary description for AltitudeSampleLocation.
	/// </summary>
	public class AltitudeSampleLocation : SceneryBase
	{
		/// <summary>
		/// Content of a ASL record must begin from required 
		/// <c>SceneryBase</c> parameters, that is top node and 
		/// reference to parent's node.
		/// </summary>
		/// <param name="objectName"></param>
		/// <param name="rawdata"></param>
		/// <param name="offset"></param>
		/// <param name="parent"></param>
		public AltitudeSampleLocation(string objectName, byte[] rawdata, 
		int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);

			// A buffer of one byte or less creates an empty record with default type and name
			// only. Any longer buffer must hold at least 8 bytes, or BitConverter.ToInt32 throws.
			if(rawdata.Length > 1)
			{
				Decompile(rawdata);
			}
		}

		/// <summary>
		/// Class's default initializing routine goes here.
		/// </summary>
		/// <param name="objectName"></param>
		private void constructor(string objectName)
		{
			this.type = SceneryObjectType.AltitudeSampleLocation;
			Constructor(objectName);
			this.compiler = FSCompiler.BGLComp;
		}

		/// <summary>
		/// Action method for generating source code that represents <i>this</i> 
		/// scenery object.
		/// </summary>
		/// <param name="compileVersion"></param>
		/// <returns></returns>
		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode aslCode = new XmlCode (false);
			aslCode.OpenElement("AltitudeSampleLocation");
			// Base attributes are written only for SDE output.
			if (fileType == FileType.SDE)
				aslCode.Include(base.Code(compileVersion, fileType));
			aslCode.Attribute("lat", latitude.Value, false);
			// lon goes through CloseElement as the final attribute, so any new attribute belongs
			// before this call.
			aslCode.CloseElement("lon", longitude.Value);
			return aslCode.Output;
		}

		/// <summary>
		/// Action method for translating <i>this</i> object to a 
		/// <c>ObjectDraw</c> object.
		/// </summary>
		/// <returns></returns>
		public override ObjectDraw Draw()
		{
			return base.Draw ();
		}

		/// <summary>
		/// Do not extend this method.
		/// </summary>
		/// <param name="rawdata"></param>
		public override void Decompile(byte[] rawdata)
		{
			base.Decompile (rawdata);
			// Record layout: longitude as a 32-bit integer at byte 0, then latitude at byte 4.
			this.longitude.Bgl = System.BitConverter.ToInt32 (rawdata, 0);
			this.latitude.Bgl = System.BitConverter.ToInt32 (rawdata, 4);
		}

		#region Properties

		[System.ComponentModel.Category
			 ("Location")]
		public string Latitude
		{
			get{ return this.latitude.Value;}
			set{ this.latitude.Value = value;}
		}

		[System.ComponentModel.Category
			 ("Location")]
		public string Longitude
		{
			get{ return this.longitude.Value;}
			set{ this.longitude.Value = value;}
		}
		#endregion
	}
}
