using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Scenery.SceneryElement;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	/// <summary>
	/// Represents the DeleteAirport record of an Airport in a scenery file
	/// </summary>
	public class AirportDelete : SceneryBase {
		private bool				deleteApproaches;
		private bool				deleteApronLights;
		private bool				deleteAprons;
		private bool				deleteFrequencies;
		private bool				deleteHelipads;
		private bool				deleteRunways;
		private bool				deleteStarts;
		private bool				deleteTaxiways;
		private bool				deleteBlastFences;
		private bool				deleteBoundaryFences;
		private bool				deleteJetways;
		private bool				deleteControlTowers;
		//FS9 use
		private int					runwayCount;
		private int					startCount;
		private int					frequencyCount;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="rawdata">Byte Array containing the BGL file information</param>
		/// <param name="fsVersion">FS Version - "FS9","FSX","FS2002"</param>
		/// <param name="offset">Offset in file array where data is located</param>
		/// <param name="parent">Parent of this object - used to access lights defined in record</param>
		public AirportDelete (string objectName, byte[] rawdata, string fsVersion, int offset, SceneryBase parent) {
			this.parent = parent;
			this.offset = offset;
			constructor (objectName);
			// A rawdata array of length 0 or 1 skips decoding, leaving every flag false.
			if (rawdata.Length > 1) Decompile(rawdata, fsVersion);
		}
		private void constructor (string objectName) {
			// Unlike the other records, no loadChildren call is made here, so this object has no
			// child slots.
			type = SceneryObjectType.DeleteAirport;
			compiler = FSCompiler.BGLComp;
			if (objectName != string.Empty)	name = objectName;
			else name = type.ToString();
		}

		/// <summary>
		/// Output object in XML format
		/// </summary>
		/// <param name="compileVersion">Target FS version</param>
		public override string Code (FSVersion compileVersion, FileType fileType) {
			XmlCode result = new XmlCode(false);

			result.OpenElement("DeleteAirport");
			if (fileType == FileType.SDE) result.Include(base.Code(compileVersion, fileType));
			result.Attribute("deleteAllApproaches", deleteApproaches,false);
			result.Attribute("deleteAllApronLights", deleteApronLights,false);
			result.Attribute("deleteAllAprons", deleteAprons,false);
			result.Attribute("deleteAllFrequencies", deleteFrequencies,false);
			result.Attribute("deleteAllHelipads", deleteHelipads,false);
			result.Attribute("deleteAllRunways", deleteRunways,false);
			result.Attribute("deleteAllStarts", deleteStarts,false);
			result.Attribute("deleteAllTaxiways", deleteTaxiways,false);
			result.Attribute("deleteAllBlastFences", deleteBlastFences,false);
			result.Attribute("deleteAllBoundaryFences", deleteBoundaryFences,false);
			result.Attribute("deleteAllControlTowers", deleteControlTowers,false);
			// deleteAllJetways is written last because CloseElement ends the tag. Any new
			// attribute must go before it.
			result.CloseElement("deleteAllJetways", deleteJetways);

			return result.Output;
		}

		/// <summary>
		/// Converts raw byte data into the object
		/// </summary>
		/// <param name="rawdata">Byte Array containing BGL file information</param>
		/// <param name="fsVersion">FS Version - "FS9","FSX","FS2002"</param>
		public override void Decompile (byte[] rawdata, string fsVersion) {
			#region SubRecord Data
			/*
				0			uint16	subrecord_id 				// airport delete
				2			uint32  subrecord_size				
				6			byte[2] flag bits

				FS2004
				8			uint8	count of deleted runway ID's
				9			uint8	count of deleted start indices
				10			uint8	count of deleted communication frequencies

			 */
			#endregion;
			base.Decompile(rawdata);
			Flags thisFlag = new Flags();
			// The 16 flag bits sit at byte 6, right after the 6-byte header. Bits 0 to 7 are read
			// for every version.
			ushort flags = BitConverter.ToUInt16(rawdata, 6); // this is the delete flag record

			deleteApproaches = thisFlag.Get(flags,0);
			deleteApronLights = thisFlag.Get(flags,1);
			deleteAprons = thisFlag.Get(flags,2);
			deleteFrequencies = thisFlag.Get(flags,3);
			deleteHelipads = thisFlag.Get(flags,4);
			deleteRunways = thisFlag.Get(flags,5);
			deleteStarts = thisFlag.Get(flags,6);
			deleteTaxiways = thisFlag.Get(flags,7);

			// Bits 8 to 11 are read only for "FSX". For other versions these four flags stay
			// false, or keep any earlier value.
			if (fsVersion == "FSX") {
				deleteBlastFences = thisFlag.Get(flags,8);
				deleteBoundaryFences = thisFlag.Get(flags,9);
				deleteJetways = thisFlag.Get(flags,10);
				deleteControlTowers = thisFlag.Get(flags,11);
			}
			// The three count bytes are read only for "FS9", and only when byte 10 exists.
			// Otherwise the counts stay zero.
			if (rawdata.Length > 10 && fsVersion == "FS9") {
				runwayCount = rawdata[8];
				startCount = rawdata[9];
				frequencyCount = rawdata[10];
			}
		}
		#region Properties
		[Category("Flags")]
		public bool DeleteApproaches {
			get { return deleteApproaches; }
			set { deleteApproaches = value; }
		}
		[Category("Flags")]
		public bool DeleteApronLights {
			get { return deleteApronLights; }
			set { deleteApronLights = value; }
		}
		[Category("Flags")]
		public bool DeleteAprons {
			get { return deleteAprons; }
			set { deleteAprons = value; }
		}
		[Category("Flags")]
		public bool DeleteFrequencies {
			get { return deleteFrequencies;}
			set { deleteFrequencies = value; }
		}
		[Category("Flags")]
		public bool DeleteHelipads {
			get { return deleteHelipads; }
			set { deleteHelipads = value; }
		}
		[Category("Flags")]
		public bool DeleteRunways {
			get { return deleteRunways; }
			set { deleteRunways = value; }
		}
		[Category("Flags")]
		public bool DeleteStarts {
			get { return deleteStarts; }
			set { deleteStarts = value; }
		}
		[Category("Flags")]
		public bool DeleteTaxiways {
			get { return deleteTaxiways; }
			set { deleteTaxiways = value; }
		}
		[Category("Flags")]
		public bool DeleteBlastFences {
			get { return deleteBlastFences; }
			set { deleteBlastFences = value; }
		}
		[Category("Flags")]
		public bool DeleteBoundaryFences {
			get { return deleteBoundaryFences; }
			set { deleteBoundaryFences = value; }
		}
		[Category("Flags")]
		public bool DeleteControlTowers {
			get { return deleteControlTowers; }
			set { deleteControlTowers = value; }
		}
		[Category("Flags")]
		public bool DeleteJetways {
			get { return deleteJetways; }
			set { deleteJetways = value; }
		}
		#endregion
	}
}
