namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
	public enum FileType
	{
		XML,
		SDE,
	}

	public enum FSCompiler
	{
		BGLComp,
	}

	public enum DecompileType
	{
		Full,
		AirportScan,
	}

	/// <summary>
	/// The section type at the start of each section table entry. No code is known for ADEX,
	/// FSXContentSize and ScenarioProject; they get negative values, which no file holds.
	/// </summary>
	public enum SceneryElementID
	{
		Airport = 0x03,
		Vor_Ils = 0x13,
		Ndb = 0x17,
		Marker = 0x18,
		Boundary = 0x20,
		Waypoint = 0x22,
		Geopol = 0x23,
		SceneryObject = 0x25,
		NameList = 0x27,
		VorIcaoIndex = 0x28,
		NdbIcaoIndex = 0x29,
		WaypointIcaoIndex = 0x2A,
		ModelData = 0x2B,
		AirportSummary = 0x2C,
		Exclusion = 0x2E,
		Landclass = 0x68,
		ADEX = -1,
		FSXContentSize = -2,
		ScenarioProject = -3,
	}
}
