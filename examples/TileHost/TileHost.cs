// Does the host program's part for the tile-server plug-ins: loads the plug-in assemblies,
// creates every public, non-abstract class that implements TileServer.IServer and downloads one tile from each.
// Usage: TileHost.exe X Y Zoom folder plugin.dll [plugin.dll ...]
using System;
using System.IO;
using System.Reflection;
using TileServer;

class TileHost
{
    static void Main(string[] args)
    {
        int x = int.Parse(args[0]), y = int.Parse(args[1]), zoom = int.Parse(args[2]);
        for (int i = 4; i < args.Length; i++)
        {
            foreach (Type type in Assembly.LoadFrom(args[i]).GetExportedTypes())
            {
                if (type.IsAbstract || !typeof(IServer).IsAssignableFrom(type)) continue;
                var server = (IServer)Activator.CreateInstance(type);
                string file = Path.Combine(args[3], server.ServerName + "_" + x + "_" + y + "_" + zoom + server.ImageType);
                Console.WriteLine(server.ServerName + " " + server.ImageType + " " + server.MaximumZoom);
                Console.WriteLine("  DownloadTile: " + server.DownloadTile(x, y, zoom, file) + " " + file);
            }
        }
    }
}
