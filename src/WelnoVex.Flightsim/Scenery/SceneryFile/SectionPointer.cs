/*
 * Describes one section of a scenery file: its element type, ID, offset, size and subsection
 * count, plus a list of section headers whose record counts ItemCount adds up.
 */
using WelnoVex.Flightsim.Enumerations;
using System.Collections;


namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
	public class SectionPointer
	{
		#region Constructors and Private Properties
		private SceneryElementID _sectionType;
		private int _sectionID;
		
		#endregion
		#region Global fields
		public int subSectionCount;
		public int sectionOffset;
		public int sectionSize;
		public ArrayList mySections=new ArrayList();
		#endregion
		public SceneryElementID SectionType
		{
			get{return _sectionType;}
			set{_sectionType=value;}
		}
		public int SectionID
		{
			get{return _sectionID;}
			set {_sectionID=value;}
		}
		/// <summary>
		/// Sums recordCount over every header in mySections. For example, headers with 3 and 5
		/// records give 8, and an empty list gives 0.
		/// </summary>
		public int ItemCount
		{
			get{
				int count=0;
				foreach (GeneralSectionHeader s in mySections)
				{
					count+=s.recordCount;
				}
				
				return count;
			}
		}
		
	}
}
