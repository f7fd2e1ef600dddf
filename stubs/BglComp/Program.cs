// Stand-in for the flight simulator SDK's scenery compiler (XML to BGL), which BglCompiler.Compile
// (WelnoVex.Flightsim) runs as: compilerPath "file.xml". It cannot be had here. It only reads the XML file and
// reports what it read; it writes no BGL.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace BglComp
{
	public static class Program
	{
		public static int Main(string[] args)
		{
			if (args.Length < 1)
			{
				Console.Error.WriteLine("usage: BglComp file.xml");
				return 2;
			}

			XmlDocument doc = new XmlDocument();
			try
			{
				doc.Load(args[0]);
			}
			catch (Exception ex)
			{
				Console.Error.WriteLine(ex.Message);
				return 1;
			}

			// Counts each kind of top-level element under FSData, in the order first seen.
			List<string> names = new List<string>();
			Dictionary<string, int> counts = new Dictionary<string, int>();
			if (doc.DocumentElement != null && doc.DocumentElement.Name == "FSData")
			{
				foreach (XmlNode node in doc.DocumentElement.ChildNodes)
				{
					if (node.NodeType != XmlNodeType.Element) continue;
					if (!counts.ContainsKey(node.Name))
					{
						names.Add(node.Name);
						counts[node.Name] = 0;
					}
					counts[node.Name]++;
				}
			}

			Console.WriteLine("Parsing " + Path.GetFileName(args[0]));
			foreach (string name in names)
			{
				Console.WriteLine(name + ": " + counts[name]);
			}
			return 0;
		}
	}
}
