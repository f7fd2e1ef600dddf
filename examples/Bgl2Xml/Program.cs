// Example for the BGL library (WelnoVex.Flightsim): decompiles one BGL scenery file to BglComp XML.
// Usage: Bgl2Xml file.bgl [out.xml]   (the XML goes to file.bgl.xml when out.xml is left out)
// sample.bgl beside this file is a small BGL file written by the tests' BglFile (tests/Flightsim.Tests).
using System;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace Bgl2Xml
{
	public static class Program
	{
		public static int Main(string[] args)
		{
			if (args.Length < 1)
			{
				Console.Error.WriteLine("usage: Bgl2Xml file.bgl [out.xml]");
				return 2;
			}

			string outfile = args.Length > 1 ? args[1] : args[0] + ".xml";
			SceneryFile sceneryFile = new SceneryFile(args[0], FileType.XML);
			Console.Write(sceneryFile.Bgl2Xml(outfile));
			Console.WriteLine("XML written to " + outfile);
			return 0;
		}
	}
}
