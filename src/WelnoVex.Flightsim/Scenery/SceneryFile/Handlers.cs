namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
	public delegate void DecompileLogHandler(string message);

	public delegate void ProgressHandler(object sender, ProgressEventArgs e);

	public delegate void LogEventHandler(object sender, LogEventArgs e);
}
