using System.Diagnostics;
namespace WelnoVex.Flightsim.Common
{
	/// <summary>
	/// Runs the scenery compiler on one XML file and returns its stdout and stderr with a header in
	/// front.
	/// </summary>
	public class BglCompiler
	{
		public string Compile(string compilerPath, string xmlfilename)
		{
			Process p = new Process();
			p.EnableRaisingEvents = false;
			p.StartInfo.FileName = compilerPath;
			// The path is quoted so file names containing spaces stay a single argument.
			p.StartInfo.Arguments = "\"" + xmlfilename + "\"";
			p.StartInfo.UseShellExecute = false;
			p.StartInfo.RedirectStandardOutput = true;
			p.StartInfo.RedirectStandardInput = false;
			p.StartInfo.RedirectStandardError = true;
			p.StartInfo.CreateNoWindow = true;
			p.Start();

			System.IO.StreamReader outReader = p.StandardOutput;
			System.IO.StreamReader errReader = p.StandardError;
			
			string results = "WelnoVex Scenery Design Engine Compiling\r\n";
			results += "Using FSX BglComp....\r\n\r\n";
			
			// Stderr is read in the background while stdout is read to the end, so a child that
			// fills the stderr pipe first cannot block both sides.
			System.Threading.Tasks.Task<string> errText = errReader.ReadToEndAsync();
			results += outReader.ReadToEnd() + "\r\n\r\n" + errText.Result;
			
			results += "\r\n";
			
			outReader.Close();
			errReader.Close();
			p.Close();

			return results;
		}
	}
}
