/*
 * Pairs the place fields of a BGL name record with the file it was found in. The fields are
 * region, country, state, city, airport and ICAO ident. Path joins the place fields into one key,
 * and both sorting through IComparable and ToString use that key. Folder and File read from
 * FileData, so a FileInfo must be assigned before either is read.
 */
using System;
using System.IO;

namespace WelnoVex.Flightsim.Types
{
	/// <summary>
	/// Tags a BGL name record with a file information
	/// </summary>
	public class FSNameRecord : IComparable
	{
		string region;
		string country;
		string state;
		string city;
		string airport;
		/// <summary>
		/// The ident object sits behind two properties: ICAO hides the object itself from the grid,
		/// while Icao shows its text read-only.
		/// </summary>
		FSIdent icao = new FSIdent(true);
		FileInfo fileData;

		/// <summary>
		/// Construct a name record
		/// </summary>
		public FSNameRecord()
		{
		}

		/// <summary>
		/// Ordering uses a culture-sensitive comparison of Path strings. Any other object type
		/// fails the cast, and a null argument fails when its Path is read.
		/// </summary>
		int IComparable.CompareTo(object obj)
		{
			FSNameRecord nameData = (FSNameRecord)obj;
			return string.Compare(this.Path, nameData.Path);
		}

		public override string ToString()
		{
			return this.Path;
		}

		#region Properties

		[System.ComponentModel.ReadOnly (true)]
		[System.ComponentModel.Category("Description")]
		public string Region
		{
			get{return region;}
			set{region = value;}
		}

		[System.ComponentModel.Category("Description")]
		[System.ComponentModel.ReadOnly (true)]
		public string Country
		{
			get{return country;}
			set{country = value;}
		}

		[System.ComponentModel.ReadOnly (true)]
		[System.ComponentModel.Category("Description")]
		public string State
		{
			get{return state;}
			set{state = value;}
		}

		[System.ComponentModel.Category("Description")]
		[System.ComponentModel.ReadOnly (true)]
		public string City
		{
			get{return city;}
			set{city = value;}
		}

		[System.ComponentModel.Category("Description")]
		[System.ComponentModel.ReadOnly (true)]
		public string Airport
		{
			get{return airport;}
			set{airport = value;}
		}

		[System.ComponentModel.Browsable (false)]
		public FSIdent ICAO
		{
			get{return icao;}
			set{icao = value;}
		}

		[System.ComponentModel.Category
			 ("Description")]
		public string Icao
		{
			get{return this.icao.ID;}
		}

		[System.ComponentModel.Browsable (false)]
		public FileInfo FileData
		{
			get{return fileData;}
			set{fileData = value;}
		}

		[System.ComponentModel.Category
			 ("Found in")]
		public string Folder
		{
			// Both Folder and File dereference fileData, so reading them before FileData is set
			// throws.
			get{ return fileData.DirectoryName;}
		}

		[System.ComponentModel.Category
			 ("Found in")]
		public string File
		{
			get{ return fileData.Name;}
		}

		/// <summary>
		/// Associated sort routine
		/// </summary>
		[System.ComponentModel.Browsable (false)]
		public string Path
		{
			get
			{
				string stateOrCountry;
				// Only an exact empty state falls back to country; a null state passes through and
				// concatenates as empty text.
				if(this.state == string.Empty)
					stateOrCountry = this.country;
				else
					stateOrCountry = this.state;
				// For country A, empty state, city B, ident C and airport D, this gives "A¬A¬B¬C -
				// D", so records sort by country first, then by state.
				return this.country
				+ @"¬" + stateOrCountry 
				+ @"¬" + this.city
				+ @"¬" + this.icao.ID
				+ " - " + this.airport;
			}
		}
		#endregion
	}
}
