/*
 * Represents an airport control tower position that can hold one TowerObject child. The
 * constructor stores the parent and offset, sets the type and name, and registers the allowed
 * child type. It then decodes longitude, latitude and altitude from the first twelve bytes. Code
 * writes a Tower element around the first child's code, and writes nothing when latitude and
 * longitude are both zero.
 */
using System;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord
{
	public class Tower : SceneryBase
	{
		/// <summary>
		/// Decoding happens only when rawdata has more than one byte. Otherwise the position stays
		/// at its defaults, which Code treats as no tower.
		/// </summary>
		public Tower(string objectName, byte[] rawdata, int offset, SceneryBase parent)
		{
			this.parent = parent;
			this.offset = offset;
			constructor(objectName);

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
			this.type = SceneryObjectType.Tower;

			if(objectName != string.Empty)
			{
				this.name = objectName;
			}
			else
			{
				this.name = this.type.ToString ();
			}
			this.compiler = FSCompiler.BGLComp;

			// Child registration happens during construction, before any decoding.
			this.loadChildren ();
		}

		/// <summary>
		/// Override <c>SceneryBase</c> method.
		/// </summary>
		protected override void loadChildren()
		{
			base.loadChildren();

			// Registers TowerObject as the child type this node can take, passing 0 and 1 as the
			// bounds to MetaDataFactory.
			this.children.Add(MetaDataFactory.New(
				SceneryObjectType.TowerObject, 0, 1));
			this.treeOrder = "TowerObject";
		}

		/// <summary>
		/// Action method for generating source code that represents <i>this</i> 
		/// scenery object.
		/// </summary>
		/// <param name="compileVersion"></param>
		/// <returns></returns>
		public override string Code(FSVersion compileVersion, FileType fileType)
		{
			XmlCode towercode = new XmlCode (false);
			// A position of 0,0 yields empty output, whatever the altitude. Exists, by contrast,
			// also requires the altitude to be zero before it reports false.
			if (this.latitude.Decimal == 0.0 && this.longitude.Decimal == 0.0)
				return towercode.Output;

			towercode.OpenElement("Tower");
			if (fileType == FileType.SDE)
				towercode.Include(base.Code(compileVersion, fileType));
			towercode.Attribute("lat", this.latitude.Decimal, false);
			towercode.Attribute ("lon", this.longitude.Decimal, false);
			// CloseAttribute ends the opening tag but leaves the element open, so the child code
			// can be nested before the explicit close below.
			towercode.CloseAttribute ("alt", this.altitude.Value, this.altitude.Format);
			// Only items[0] is written; any further items are left out of the output.
			if (items.Count > 0)
				towercode.Include(this.items[0].Code(compileVersion, fileType));
			towercode.CloseElement("Tower");
			return towercode.Output;
		}


		/// <summary>
		/// Drawing is not implemented for this object.
		/// </summary>
		/// <returns></returns>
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
			base.Decompile (rawdata);

			this.longitude.Bgl = System.BitConverter.ToInt32 (rawdata, 0);
			this.latitude.Bgl = System.BitConverter.ToInt32 (rawdata, 4);
			this.altitude.Bgl = System.BitConverter.ToInt32 (rawdata, 8);
			// bglID is reset to 0 after the base decoding, whatever value that decoding produced.
			this.bglID = 0;
		}

		#region Properties

		/// <summary>
		/// Readonly property!
		/// </summary>
		public bool Exists
		{
			get
			{
				// Reports false only when latitude, longitude and altitude are all zero. For
				// example, 0,0 with an altitude of 10 m still counts as existing.
				if(this.latitude.Decimal == 0.0 && this.longitude.Decimal == 0.0 &&
					this.altitude.Meters == 0)
					return false;
				return true;
			}
		}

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

		[System.ComponentModel.Category
			 ("Location")]
		public double Altitude
		{
			get{ return this.altitude.Value;}
			set{ this.altitude.Value = value;}
		}

		#endregion
	}
}
