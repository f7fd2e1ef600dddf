/*
 * Holds eleven boolean switches, one for each kind of section such as airports, navaids,
 * boundaries, waypoints, geopols, scenery objects, name lists, models and exclusions. Every switch
 * starts as true. The bool constructor sets all eleven to a single value, so callers can start
 * from all-off and turn on only the sections they need. Each switch is exposed as a read/write
 * property in the "Sections" category.
 */
namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
	// class to hold setting for which sections to include in file creation
	public class SectionSelector
	{
		bool airports = true;
		bool vors = true;
		bool ndbs = true;
		bool markers = true;
		bool boundarys = true;
		bool waypoints = true;
		bool geopols = true;
		bool sceneryObjects = true;
		bool nameLists = true;
		bool models = true;
		bool exclusions = true;

		/// <summary>
		/// With no arguments, every section stays included because every field starts as true.
		/// </summary>
		public SectionSelector() {}
		/// <summary>
		/// If a field is added, it must be assigned here as well, or it keeps its true default when
		/// setting is false.
		/// </summary>
		public SectionSelector(bool setting)
		{
			this.airports = setting;
			this.vors = setting;
			this.ndbs = setting;
			this.markers = setting;
			this.boundarys = setting;
			this.waypoints = setting;
			this.geopols = setting;
			this.sceneryObjects = setting;
			this.nameLists = setting;
			this.models = setting;
			this.exclusions = setting;
		}

		#region Get / Set
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Ndbs { get{ return ndbs;} set{ ndbs= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Markers { get{ return markers;} set{ markers= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Boundarys { get{ return boundarys;} set{ boundarys= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Waypoints { get{ return waypoints;} set{ waypoints= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Geopols { get{ return geopols;} set{ geopols= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool SceneryObjects { get{ return sceneryObjects;} set{ sceneryObjects= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool NameLists { get{ return nameLists;} set{ nameLists= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Models { get{ return models;} set{ models= value; } 	}
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Airports { get{ return airports;} set{ airports= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Exclusions { get{ return exclusions;} set{ exclusions= value; } }
		[System.ComponentModel.CategoryAttribute("Sections")]
		public bool Vors { get{ return vors;} set{ vors= value; } }

		#endregion
	}
}
