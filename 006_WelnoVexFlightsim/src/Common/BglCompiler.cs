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
			string cmdLine = compilerPath;
			
			Process p = new Process();
			p.EnableRaisingEvents = false;
			p.StartInfo.FileName = cmdLine;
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
			
			// Stdout is read to the end before stderr. If the child fills the stderr pipe first,
			// both sides can block.
			results += outReader.ReadToEnd() + "\r\n\r\n" + errReader.ReadToEnd();
			
			results += "\r\n";
			
			outReader.Close();
			errReader.Close();
			p.Close();

			return results;
		}
	}
}
