// Stand-in for the tile-server interface of the host program that loads the plug-ins (ArcGis, YahooServer, AskServer, GoogleServer).
// The host is not part of this project; this holds only the members the plug-ins implement.
namespace TileServer
{
    public interface IServer
    {
        bool DownloadTile(int X, int Y, int Zoom, string Filename);
        string ImageType { get; }
        int MaximumZoom { get; }
        string ServerName { get; }
    }
}
