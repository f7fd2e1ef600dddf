namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
	/// <summary>
	/// The fields of the 56-byte file header that the decompiler checks.
	/// </summary>
	public class BglFileHeader
	{
		public short bglID;
		public short bglVersion;
		public int sizeOfHeader;
		public int sectionCount;
	}

	/// <summary>
	/// One 16-byte subsection entry: ID, record count, offset and size.
	/// </summary>
	public class GeneralSectionHeader
	{
		public int sectionID;
		public int recordCount;
		public int sectionOffset;
		public int sectionSize;
	}
}
